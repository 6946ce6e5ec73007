#region Using Directives

using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using System.Globalization;

using Elmerio.TD.Compiler;
using Elmerio.TD.Compiler.Typhoon;

#endregion Using Directives

namespace Elmerio.TD.Compiler.DOM
{
	/// <summary>
	/// Lookups by PropertyType scan the list. The Add overloads below keep one entry per type, but
	/// the inherited List.Add used by Inherit does not check for duplicates.
	/// </summary>
	public class SALPropertyList : List<ISALProperty>
	{

		#region Private DLL Imports
		/// <summary>
		/// GDI measurement of a string in the font currently selected into the DC; it averages
		/// character widths of variable-pitch fonts.
		/// </summary>
		[DllImport("gdi32.dll")]
		private static extern bool GetTextExtentPoint
        (
			IntPtr hdc, // handle to DC 
			string lpString, // text string
			int cbString, // characters in string
			ref Size lpSize    // string size
		);

		/// <summary>
		/// Fills TEXTMETRIC for the font selected into the DC; CalculateFontRatio reads height,
		/// average width and the pitch bit from it.
		/// </summary>
		[DllImport("Gdi32.dll")]
		private static extern bool GetTextMetrics
		(
			IntPtr hdc,             // Handle to DC
			out TEXTMETRIC lptm     // Metrics
		);
		/// <summary>
		/// Returns the object previously selected, which CalculateFontRatio puts back before the
		/// font handle is deleted.
		/// </summary>
		[DllImport("Gdi32.dll")]
		private static extern IntPtr SelectObject
		(
		 IntPtr hdc,     // Handle to a device context (DC)
		 IntPtr hgdiobj   // Handle to a GDI object
		);

		/// <summary>
		/// Frees the GDI font handle created by Font.ToHfont.
		/// </summary>
		[DllImport("Gdi32.dll")]
		private static extern bool DeleteObject(
		 IntPtr hdc      // Handle to a GDI object
		);
		#endregion

		// Support for computation of average character size for font
		private const string AVG_SIZE_STR          = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ";
		/// <summary>
		/// Process-wide cache of measured ratios keyed by font name, size and style, filled by
		/// GetFontRatio and shared by every list.
		/// </summary>
		private static FontSizeMetricList mFontInfo = new FontSizeMetricList();
		/// <summary>
		/// Ratio used to convert size properties; Convert computes it only when it is not already
		/// defined, so a ratio set through UseFontRatio is kept.
		/// </summary>
		private FontSizeRatio mUseFontRatio;

		/// <summary>
		/// Control type the properties belong to; it selects the conversion target in the lookup
		/// table and makes Add by instruction do nothing for ActiveX.
		/// </summary>
		private Datatype mParentType;
		private bool mhasClassProperties;
		private bool mEtchedStyle;

		/// <summary>
		/// Managed mirror of the GDI TEXTMETRIC record filled by GetTextMetrics; fields are
		/// marshalled by position, so their order and types must stay as they are.
		/// </summary>
		internal struct TEXTMETRIC
		{
			public int tmHeight;
			public int tmAscent;
			public int tmDescent;
			public int tmInternalLeading;
			public int tmExternalLeading;
			public int tmAveCharWidth;
			public int tmMaxCharWidth;
			public int tmWeight;
			public int tmOverhang;
			public int tmDigitizedAspectX;
			public int tmDigitizedAspectY;
			public char tmFirstChar;
			public char tmLastChar;
			public char tmDefaultChar;
			public char tmBreakChar;
			public byte tmItalic;
			public byte tmUnderlined;
			public byte tmStruckOut;
			public byte tmPitchAndFamily;
			public byte tmCharSet;
		}
		
		public bool EtchedStyle
		{
			get {return mEtchedStyle;}
			set {mEtchedStyle = value;}
		}

		public bool HasClassProperties
		{
			get {return mhasClassProperties;}
			set {mhasClassProperties = value;}
		}

		/// <summary>
		/// Exposes the same static cache that GetFontRatio searches and appends to.
		/// </summary>
		static public FontSizeMetricList FontInfo
		{
			get { return mFontInfo; }
		}

		/// <summary>
		/// GDI character set of the default TextBox font, rewritten on each CalculateFontRatio call
		/// and passed to the measured Font.
		/// </summary>
		private static byte mCharacterSet;
		
		//Cache of control types and their possible properties, 
		//data types of the property values, and whether the
		//property is implemented for the control
		private static PropertyLookupInfoList mPropLookupTable;
		
		/// <summary>
		/// Must be assigned before CreateProperty, the Add overloads that create properties, or
		/// SwitchParentType run, since they call it without a null check.
		/// </summary>
		static public PropertyLookupInfoList PropertiesLookupTable
		{
			get {return mPropLookupTable;}
			set {mPropLookupTable = value;}
		}

		#region ControlDefaultPropertiesLists
		//Different control types have unique default values for the same
		//property.
		//These lists are defined here
		public static readonly SALPropertyList TextBoxDefaultList       = new SALPropertyList(Datatype.TextBox);
		/// <summary>
		/// Each default list starts empty with only its parent type set; being static, the same
		/// instance is handed to every caller of GetControlDefaultList, so changes to it are seen
		/// everywhere.
		/// </summary>
		public static readonly SALPropertyList MultilineDefaultList     = new SALPropertyList(Datatype.Multiline);
		public static readonly SALPropertyList LabelDefaultList         = new SALPropertyList(Datatype.Label);
		public static readonly SALPropertyList GroupBoxDefaultList      = new SALPropertyList(Datatype.GroupBox);
		public static readonly SALPropertyList FrameDefaultList         = new SALPropertyList(Datatype.Frame);
		public static readonly SALPropertyList LineDefaultList          = new SALPropertyList(Datatype.Line);
		public static readonly SALPropertyList ChildGridDefaultList     = new SALPropertyList(Datatype.ChildGrid);
		public static readonly SALPropertyList ButtonDefaultList        = new SALPropertyList(Datatype.Button);
		public static readonly SALPropertyList RadioDefaultList         = new SALPropertyList(Datatype.Radio);
		public static readonly SALPropertyList CheckBoxDefaultList      = new SALPropertyList(Datatype.CheckBox);
		public static readonly SALPropertyList OptionDefaultList        = new SALPropertyList(Datatype.Option);
		public static readonly SALPropertyList ListDefaultList          = new SALPropertyList(Datatype.List);
		public static readonly SALPropertyList VisListDefaultList		= new SALPropertyList(Datatype.VisList);
		public static readonly SALPropertyList ComboBoxDefaultList      = new SALPropertyList(Datatype.ComboBox);
		public static readonly SALPropertyList PictureDefaultList       = new SALPropertyList(Datatype.Picture);
		public static readonly SALPropertyList HScrollBarDefaultList    = new SALPropertyList(Datatype.HScrollBar);
		public static readonly SALPropertyList VScrollBarDefaultList    = new SALPropertyList(Datatype.VScrollBar);
		public static readonly SALPropertyList MonthCalendarDefaultList = new SALPropertyList(Datatype.MonthCalendar);
		public static readonly SALPropertyList DateTimeDefaultList      = new SALPropertyList(Datatype.DateTimePicker);
		public static readonly SALPropertyList TabDefaultList           = new SALPropertyList(Datatype.Tabs);
		public static readonly SALPropertyList RichTextBoxDefaultList   = new SALPropertyList(Datatype.RichTextBox);
		public static readonly SALPropertyList FormDefaultList          = new SALPropertyList(Datatype.Form);
		public static readonly SALPropertyList DialogDefaultList        = new SALPropertyList(Datatype.DialogBox);
		public static readonly SALPropertyList ParentGridDefaultList    = new SALPropertyList(Datatype.ParentGrid);
		public static readonly SALPropertyList ToolbarDefaultList       = new SALPropertyList(Datatype.Toolbar);
		public static readonly SALPropertyList ColumnDefaultList        = new SALPropertyList(Datatype.Column);
		public static readonly SALPropertyList MDIDefaultList           = new SALPropertyList(Datatype.MDI);
		public static readonly SALPropertyList TreeDefaultList          = new SALPropertyList(Datatype.TreeControl);
		public static readonly SALPropertyList NavigatorDefaultList     = new SALPropertyList(Datatype.Navigator);
		public static readonly SALPropertyList WPFHostDefaultList       = new SALPropertyList(Datatype.WPFHost);
		#endregion

		#region Constructors
        /// <summary>
        /// Leaves the parent type at the enum's default value until ParentType or SwitchParentType
        /// sets it.
        /// </summary>
        public SALPropertyList()
        { }

        public SALPropertyList(Datatype newParentHost)
        {
            mParentType = newParentHost;
        }
        #endregion


		/// <summary>
		/// Returns the first property of the given type, or null when none matches; with duplicates
		/// only the first is visible. IsDefined, TryGetValue and EmitFont call it repeatedly, each
		/// time a full scan.
		/// </summary>
		public ISALProperty this[PropertyType propType]
		{
			get
			{
				foreach (ISALProperty thisProp in this)
				{
					if (thisProp.Type == propType)
					{
						return thisProp;
					}
				}
				return null;
			}
		}

		/// <summary>
		/// True with the property when the indexer finds one, false with null otherwise.
		/// </summary>
		public bool TryGetValue(PropertyType propType, out ISALProperty salProperty)
		{
			bool res = false;
			salProperty = this[propType];
			if (salProperty != null)
			{
				res = true;
			}

			return res;
		}

		#region Public Methods
		public Datatype ParentType
		{
			get { return mParentType; }
			set { mParentType = value; }
		}

		public FontSizeRatio UseFontRatio
		{
			get { return mUseFontRatio; }
			set { mUseFontRatio = value; }
		}

		/// <summary>
		/// Returns the default property list for a given type
		/// </summary>
		public static SALPropertyList GetControlDefaultList(Datatype type)
		{

			if (type == Datatype.TextBox)
				return TextBoxDefaultList;
			//the label, textbox, and group box defaults lists are the same
			//except that their backcolor has unique instructions
			else if (type == Datatype.Label)
				return LabelDefaultList;
			else if (type == Datatype.GroupBox)
				return GroupBoxDefaultList;
			else if (type == Datatype.Frame)
				return FrameDefaultList;
			else if (type == Datatype.Line)
				return LineDefaultList;
			else if (type == Datatype.ChildGrid)
				return ChildGridDefaultList;
			else if (type == Datatype.Button)
				return ButtonDefaultList;
			else if (type == Datatype.Radio)
				return RadioDefaultList;
			else if (type == Datatype.ComboBox)
				return ComboBoxDefaultList;
			else if (type == Datatype.Option)
				return OptionDefaultList;
			else if (type == Datatype.List)
				return ListDefaultList;
			else if (type == Datatype.VisList)
				return VisListDefaultList;
			else if (type == Datatype.Picture)
				return PictureDefaultList;
			else if (type == Datatype.HScrollBar)
				return HScrollBarDefaultList;
			else if (type == Datatype.VScrollBar)
				return VScrollBarDefaultList;
			else if (type == Datatype.MonthCalendar)
				return MonthCalendarDefaultList;
			else if (type == Datatype.DateTimePicker)
				return DateTimeDefaultList;
			else if (type == Datatype.Tabs)
				return TabDefaultList;
			else if (type == Datatype.RichTextBox)
				return RichTextBoxDefaultList;
			else if (type == Datatype.Form)
				return FormDefaultList;
			else if (type == Datatype.DialogBox)
				return DialogDefaultList;
			else if (type == Datatype.Toolbar)
				return ToolbarDefaultList;
			else if (type == Datatype.ParentGrid)
				return ParentGridDefaultList;
			else if (type == Datatype.Column)
				return ColumnDefaultList;
			else if (type == Datatype.Multiline)
				return MultilineDefaultList;
			else if (type == Datatype.MDI)
				return MDIDefaultList;
			else if (type == Datatype.TreeControl)
				return TreeDefaultList;
			else if (type == Datatype.Navigator)
				return NavigatorDefaultList;
			else if (type == Datatype.CheckBox)
				return CheckBoxDefaultList;
			else if (type == Datatype.WPFHost)
				return WPFHostDefaultList;

			return null;
		}

		/// <summary>
		/// Replaces entries whose instruction equals replaceType with the parent list's property of
		/// the same type, collecting the candidates first and swapping them afterwards.
		/// </summary>
		public void Inherit(SALPropertyList thatPropertyList, SALPropertyInstruction replaceType, Boolean parentEtched)
		{
			SALPropertyList	addList = new SALPropertyList();
			
			//find all the properties that are defined as the replacetype and are
			//defined in the parent
			foreach (ISALProperty thisSALProp in this)
			{
				SALPropertyBase thisProp = thisSALProp as SALPropertyBase;
				if (thisProp.Instruction == replaceType)
				{
					// Types missing from the parent list keep this list's own entry.
					SALPropertyBase parentProp = thatPropertyList[thisProp.Type] as SALPropertyBase;

					if (parentProp != null)
					{
						// A Datatype property is taken from the parent unless the parent value is
						// the literal ImpliedString, in which case this list keeps its own.
						if (thisProp.Type == PropertyType.Datatype)
						{
							if (parentProp.Value != "ImpliedString")
                            {
								addList.Add(parentProp);
                            }
						}
						else
						{
							// When the parent is etched its background colour is not inherited;
							// any other type is copied.
							if (!parentEtched || parentProp.Type != PropertyType.BackgroundColor)
							{
								addList.Add(parentProp);
							}
						}
					}
				}
			}
			
			//replace these properties with the parent's properties
			foreach (SALPropertyBase thisProp in addList)
			{
				// The swap runs after the scan because removing from a List inside its foreach
				// would throw. The parent's own object is added, not a copy, so changes through
				// either list affect both, and inherited entries move to the end of this list.
				this.Remove(this[thisProp.Type]);
				this.Add(thatPropertyList[thisProp.Type]) ;
			}
			
			//release resources
			addList = null;
		
		}
		
		/// <summary>
		/// Retags every entry carrying toReplace with newValue; values and order stay unchanged.
		/// </summary>
		public void Replace(SALPropertyInstruction toReplace, SALPropertyInstruction newValue)
		{
			for (int i = 0; i < this.Count; i++)
			{
				if ( (this[i] as SALPropertyBase).Instruction == toReplace)
				{
					(this[i] as SALPropertyBase).Instruction = newValue;
				}
			}
		}

		/// <summary>
		/// Upsert by value: a new property is created when the type is absent, otherwise the
		/// existing object gets the new value and UseSpecifiedValue and keeps its position.
		/// </summary>
		public void Add(PropertyType newPropType, string newPropValue)
		{
			ISALProperty specifiedProp;
			//add the specified property if it is not already defined
			if (!this.IsDefined(newPropType))
			{
				// CreateProperty throws when the type is not valid for the parent control type.
				specifiedProp = CreateProperty(newPropType, newPropValue, SALPropertyInstruction.UseSpecifiedValue);
                base.Add(specifiedProp);
            }
			else
			{
				//replace the defined property with the specified value
				specifiedProp = this[newPropType];
				specifiedProp.Value = newPropValue;
				specifiedProp.Instruction = SALPropertyInstruction.UseSpecifiedValue;
			}
			
		}

		/// <summary>
		/// Upsert by instruction with an empty value; for an ActiveX parent the call does nothing,
		/// even for types already present.
		/// </summary>
		public void Add(PropertyType newPropType, SALPropertyInstruction newPropInstruction)
		{
			// If property list is for ActiveX let's not do anything
			if (mParentType != Datatype.ActiveX)
			{
				ISALProperty inheritProp;
				//add the property only if it isn't already defined
				if (!this.IsDefined(newPropType))
				{
					inheritProp = CreateProperty(newPropType, "", newPropInstruction);
					// HasClassProperties is raised only when a new inherited property is created;
					// retagging an existing one in the else branch leaves the flag as it was.
					if (!HasClassProperties && newPropInstruction == SALPropertyInstruction.UseInheritedValue)
					{
						HasClassProperties = true;
					}
                    base.Add(inheritProp);
                }
				else
				{
					//update the instruction for the property
					inheritProp = this[newPropType];
					inheritProp.Instruction = newPropInstruction;
				}
			}
		}
		

		#region Create Private Functions
		//function that creates the properties based on the property type
		public ISALProperty CreateProperty(PropertyType newPropType, string newPropValue, SALPropertyInstruction newPropInstruction)
		{
			// Seed values only; LookupConversionTarget overwrites both through ref when it
			// succeeds.
			BasePropType basePropType = BasePropType.NumberProp; 
			PropertyTargetInfo targetInfo = null;
			if (!mPropLookupTable.LookupConversionTarget(newPropType, mParentType, ref basePropType, ref targetInfo))
			{
				throw new Exception("Invalid property <" + newPropType.ToString() + ">" + " added to control type " + mParentType.ToString() );
			}
			// Every concrete class receives the same parent type, raw value, instruction and
			// target info; a base kind without a case returns null.
			switch (basePropType)
			{
				case BasePropType.BooleanProp:
					return new SALBooleanProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.ColorProp:
					return new SALColorProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.FontProp:
					return new SALFontProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.NumberProp:
					return new SALNumericProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.SizeProp:
					return new SALSizeProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.StringProp:
					return new SALStringProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.ListProp:
					return new SALListProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.ImageProp:
					return new SALImageProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				case BasePropType.Brush:
					return new SALBrushProperty(newPropType, mParentType, newPropValue, newPropInstruction, targetInfo);
				default:
					return null;
			}
		}
		#endregion
		
		
		//changes the conversion information contained in the properties (to be reused with different controls)
		public void SwitchParentType(Datatype newParentType) 
		{
			// Reuses the same property objects for another control type by refreshing their
			// conversion targets.
			PropertyTargetInfo destInfo = null;
			BasePropType basePropType  = BasePropType.NumberProp;
			mParentType = newParentType;
			for (int i = 0; i < this.Count; i++)
			{
				destInfo = null;
				// Only TargetInfo changes: each object keeps its class even if the new parent maps
				// its type to another base kind, and entries the lookup rejects keep their old
				// target info.
				if (mPropLookupTable.LookupConversionTarget(this[i].Type, mParentType, ref basePropType, ref destInfo))
				{
					this[i].TargetInfo = destInfo;
				}
			}
		}

		#region Conversion

		/// Checks all properties and converts to XAML format
		public void Convert(ISALDOM parent)
		{
			// Values gathered in the font pass feed the ratio choice; typeStr records what is
			// being converted so the outer catch can name it.
			string fontName      = ""; 
			string fontSizeStr   = "";
			string fontEnhStr    = "";
			string typeStr       = "";
			bool   horzOrVert    = false;  // false for vert, true for horz
			bool   NeedFontRatio = false;
			string mappedFontName = "";
			SALColorProperty colorProp  = null;
			SALColorProperty bgColorProp = null;


			// Any exception escaping the passes, including a fatal AnalyzeException rethrown by an
			// inner catch, stops conversion of the remaining properties and is logged as a
			// BadPropertyForDatatype warning naming typeStr.
			try
			{
				// First pass converts fonts only, so the ratio is known before any size property
				// is converted; a non-fatal AnalyzeException skips just that property.
				foreach (ISALProperty thisProp in this)
				{
					if (thisProp is SALFontProperty)
					{
						try
						{
							typeStr = "Font";
							thisProp.Convert(parent);
							switch (thisProp.Type)
							{
								case PropertyType.FontName :
									mappedFontName = thisProp.Value;
									fontName       = thisProp.ILValue;
									break;
								case PropertyType.FontSize  :
									fontSizeStr    = thisProp.ILValue;
									break;
								case PropertyType.FontEnh  :
									fontEnhStr     = thisProp.ILValue;
									break;
							}
						}
						catch (AnalyzeException aex)
						{
							if (aex.FailureSeverity == ErrorSeverity.FatalInternal)
                            {
								throw aex;
                            }
						}
						// Any non-TrueType font property sends the ratio choice to the precomputed
						// tables.
						if ( (thisProp as SALFontProperty).NonTrueTypeFont)
						{
							NeedFontRatio = true;
						}
					}
				}
				// MDI, or a list whose converted font name is empty, gets a fixed ratio; a
				// non-TrueType font is looked up by its raw Value, and any other font is measured
				// or read from cache by its converted ILValue.
				if (! mUseFontRatio.IsDefined)
				{
				    // MDI always uses window ratio
					// If there is no font defined, use Win98ish.
					// Others that use pre-compiled info,
					// Roman, Script and Arial Unicode MS
					if (mParentType == Datatype.MDI || fontName == "")
                    {
						mUseFontRatio = new FontSizeRatio(80, 96);
                    }
					else if (NeedFontRatio)
					{
						mUseFontRatio = GetMappedFontRatio(mappedFontName, fontSizeStr, fontEnhStr);
					}
					else 
                    {
						mUseFontRatio = GetFontRatio(fontName, fontSizeStr, fontEnhStr, parent);
                    }
				}

				// Second pass runs in list order, which matters: ToolbarSize reads horzOrVert,
				// true only once a ToolbarPosition of Left or Right was converted earlier in the
				// list, and a brush can only suppress a colour property seen before it.
				foreach (ISALProperty thisProp in this)
				{
					try
					{
						if (! (thisProp is SALFontProperty))
						{
							typeStr = thisProp.Type.ToString();
							if (thisProp is SALSizeProperty)
							{
								// Example: Position Left converted before Size makes horzOrVert
								// true, so ConvertVertical becomes false; with no earlier position
								// it stays true.
								if (thisProp.Type == PropertyType.ToolbarSize)
								{
                                    (thisProp as SALSizeProperty).ConvertVertical = !horzOrVert;
								}
								
								(thisProp as SALSizeProperty).Convert(parent, mUseFontRatio);
							}
							else
							{
								if ( thisProp is SALColorProperty)
								{
									if (thisProp.Type  == PropertyType.BackgroundColor)
                                    {
										bgColorProp = thisProp as SALColorProperty;
                                    }
									else if (thisProp.Type  == PropertyType.TextColor)
                                    {
										colorProp = thisProp as SALColorProperty; 
                                    }
								}
 
								thisProp.Convert(parent);
								if (thisProp.Type  == PropertyType.ToolbarPosition)
								{
									if (thisProp.Value == @"Left" || thisProp.Value == @"Right")
									{
										horzOrVert = true;
									}
								}
								// An active text or background brush marks the matching colour
								// property SkipXAML so only one of the two is written.
								if (thisProp is SALBrushProperty)
								{
									if (!(thisProp as SALBrushProperty).SkipXAML)
									{
										if (thisProp.Type == PropertyType.TextBrush)
										{
											if (colorProp != null)
											{
												colorProp.SkipXAML = true;
											}
										}
										else if (thisProp.Type == PropertyType.BackgroundBrush)
										{
											if (bgColorProp != null)
											{
												bgColorProp.SkipXAML = true;
											}
										}
									}
								}
							}
						}
					}
					catch (AnalyzeException aex)
					{
						if (aex.FailureSeverity == ErrorSeverity.FatalInternal)
                        {
							throw aex;
                        }
					}
				}
			}
			catch
            {
				// Unexpected - override the severity to warning
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.BadPropertyForDatatype, ErrorSeverity.Warning, 0, typeStr);
            }
		}

		#endregion

		//Emit as IL and add appropriate attributes
		public void Emit(ISALDOM parent)
		{
			// Font attributes come from EmitFont; the loop below skips font properties so they are
			// not written twice.
			EmitFont(parent);
			foreach (ISALProperty thisProp in this)
			{
				// Properties with AutoGen false are not emitted here.
				if (thisProp.AutoGen && !(thisProp is SALFontProperty) )
				{
					thisProp.Emit(parent);
				}
			}
		}

		/// <summary>
		/// Emits one property as IL when present and reports whether it was found.
		/// </summary>
		public bool EmitIfDefined(PropertyType propType, ISALDOM parent)
		{
			ISALProperty specificProp = this[propType];
			if (specificProp != null)
			{
				specificProp.EmitAsIL(parent);
				return true;
			}
			return false;
		}

		public void EmitFont(ISALDOM parent)
		{
			String fontEnhStr    = "";
			bool   skipFontSize  = false;
			
			// Progress bars and splitter bars get no font attributes at all.
			if (parent.Type != Datatype.ProgressBar && parent.Type != Datatype.SplitterBar)
			{			
				if (this[PropertyType.FontEnh] != null)
				{
					// Enhancements are read from the raw Value, while name and size use ILValue.
					fontEnhStr        = this[PropertyType.FontEnh].Value;
				}

				if (this[PropertyType.FontName] != null)
				{
                    string fontName = this[PropertyType.FontName].ILValue;
					XamlEngine.Instance.Writer.WriteAttributeString("FontFamily", fontName);
					// A font named System makes the size a fixed 12 instead of the converted point
					// size.
					skipFontSize = (fontName == "System");
				}

				if (skipFontSize)
				{
					// Let it use system metrics
					XamlEngine.Instance.Writer.WriteAttributeString("FontSize", "12");
				}
				else 
				{
					// Convert fontsize from 72dpi to correct form wpf font size
					int userFontSize;
					if (this[PropertyType.FontSize] != null && Int32.TryParse(this[PropertyType.FontSize].ILValue, out userFontSize))
					{
						// Points at 72 per inch become WPF units at 96 per inch: size 9 gives 9 *
						// 96 / 72 = 12, size 10 about 13.33. The en-US culture keeps a period as
						// decimal separator on any machine locale. An unparsable size writes no
						// FontSize.
						string newFontSize = (userFontSize * 96f / 72f).ToString(System.Globalization.CultureInfo.GetCultureInfo("en-US"));
						XamlEngine.Instance.Writer.WriteAttributeString("FontSize", newFontSize);
					}
				}

				if (fontEnhStr != "")
				{
					// Substring tests, so one FontEnh string such as Bold Italic sets several
					// attributes.
					if (fontEnhStr.Contains("Bold"))
					{
						XamlEngine.Instance.Writer.WriteAttributeString("FontWeight", "Bold");
					}
					if (fontEnhStr.Contains("Italic"))
					{
						XamlEngine.Instance.Writer.WriteAttributeString("FontStyle", "Italic");
					}
					if (fontEnhStr.Contains("Underline"))
					{
						XamlEngine.Instance.Writer.WriteAttributeString("FontUnderline", "true");
					}
					if (fontEnhStr.Contains("Strikeout"))
					{
						XamlEngine.Instance.Writer.WriteAttributeString("FontStrikethrough", "true");
					}

				}
			}
		}

		//check if the list contains a specific property type
		public bool IsDefined(PropertyType typeToCheck)
		{
			// Same linear scan as the indexer.
			return (this[typeToCheck] != null);
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Fixed ratios keyed by exact font name and size text; a size with no case, such as 7 or
		/// 10.5, falls to that font's default, and unknown names fall to the outer default.
		/// </summary>
		private FontSizeRatio GetMappedFontRatio(string fontName, string fontSizeStr, string fontEnhStr)
        {
			// Precalculated ratios for mapped fonts
			switch (fontName)
			{
				case @"Roman":
					switch (fontSizeStr)
					{
						case "4": return new FontSizeRatio(20, 36);
						case "6": return new FontSizeRatio(30, 60);
						case "8": return new FontSizeRatio(50, 84);
						case "9": return new FontSizeRatio(50, 84);
						case "10": return new FontSizeRatio(60, 96);
						case "11": return new FontSizeRatio(69, 108);
						case "12": return new FontSizeRatio(69, 108);
						case "14": return new FontSizeRatio(90, 132);
						case "16": return new FontSizeRatio(100, 144);
						case "18": return new FontSizeRatio(110, 168);
                        default: return new FontSizeRatio(80, 100);
                    }
				case @"Script":
					switch (fontSizeStr)
					{
						case "4": return new FontSizeRatio(10, 36);
						case "6": return new FontSizeRatio(20, 60);
						case "8": return new FontSizeRatio(30, 72);
						case "9": return new FontSizeRatio(40, 84);
						case "10": return new FontSizeRatio(40, 96);
						case "11": return new FontSizeRatio(50, 108);
						case "12": return new FontSizeRatio(50, 108);
						case "14": return new FontSizeRatio(60, 132);
						case "16": return new FontSizeRatio(70, 144);
						case "18": return new FontSizeRatio(80, 168);
						case "20": return new FontSizeRatio(100, 180);
						case "24": return new FontSizeRatio(120, 216);
						case "30": return new FontSizeRatio(140, 276);
						case "36": return new FontSizeRatio(180, 324);
                        default: return new FontSizeRatio(80, 100);
                    }
				case @"Arial Unicode MS":
					switch (fontSizeStr)
					{
						case "4": return new FontSizeRatio(30, 36);
						case "6": return new FontSizeRatio(40, 72);
						case "8": return new FontSizeRatio(60, 96);
						case "9": return new FontSizeRatio(70, 96);
						case "10": return new FontSizeRatio(70, 108);
						case "11": return new FontSizeRatio(80, 120);
						case "12": return new FontSizeRatio(90, 132);
						case "14": return new FontSizeRatio(110, 156);
						case "16": return new FontSizeRatio(120, 168);
						case "18": return new FontSizeRatio(130, 204);
                        default: return new FontSizeRatio(90, 132);
                    }
				case @"System":
					// No change for this font
					return new FontSizeRatio(80, 96);
				default:
					// Fonts without precalculated ratios
					return new FontSizeRatio(80, 100);
			}
		}
		
		private FontSizeRatio GetFontRatio(string fontName, string fontSizeStr, string fontEnhStr, ISALDOM parent)
		{

			// Size 8 is used when no size text was converted.
			int fontSize         = 8;
			FontStyle fStyle     = FontStyle.Regular;
			
			// Get size
			if (!string.IsNullOrEmpty(fontSizeStr))
            {
				// Non-integer text such as 8.5 throws FormatException here; nothing in this method
				// catches it, so it reaches the outer catch in Convert.
				fontSize = System.Convert.ToInt32(fontSizeStr);
            }

			// get style combination
			if (!string.IsNullOrEmpty(fontEnhStr))
			{
				try
				{
					// Only Bold and Italic affect the measured metrics; Bold Italic sets both
					// flags, and Underline and Strikeout are ignored for the ratio.
					if (fontEnhStr.Contains("Bold"))
					{
						fStyle = FontStyle.Bold;
					}
					if (fontEnhStr.Contains("Italic"))
                    {
						fStyle |= FontStyle.Italic;
                    }
				}
				catch (Exception)
				{
				}
			}

			// Walk ratios already calculated
			foreach (FontSizeMetric fs in mFontInfo)
			{
				// A cache hit needs an exact match on name, size and style; the cache is static,
				// so results are shared by all lists.
				if (fs.FontName == fontName && fs.FontSize == fontSize && fs.FontStyle == fStyle)
				{
					return fs.SizeRatio;
				}
			}
			
			// No match calculate and remember
			FontSizeMetric fsm = CalculateFontRatio(fontName, fontSize, fStyle, parent);
			// Appended after measuring, so a later call with the same key returns the cached ratio
			// without touching GDI.
			mFontInfo.Add(fsm);
			return fsm.SizeRatio;
		}
		
		// Calculate font from screen
		// * Load the font and calculate the average width for the character set,
		//   using GetTextExtentPoint when the font is not fixed pitch (it uses the screen resolution).
		//   The pixels are then converted back to forms positioning units.
		// * Get TextMetric values (dll) so we can get the pixels for a font with its style (weight).
		private FontSizeMetric CalculateFontRatio(string fontName, int fontSize, FontStyle fStyle, ISALDOM parent)
		{  
			FontSizeMetric subject = new FontSizeMetric();
			Graphics graphics      = null;
			var size               = Size.Empty;
		
			// This isn't much but it gives us access to the graphics area
			var tf = new System.Windows.Forms.TextBox();
			// A throwaway TextBox supplies a screen Graphics and the character set of the default
			// control font.
			graphics = tf.CreateGraphics();
			graphics.PageUnit = GraphicsUnit.Pixel;
			mCharacterSet = tf.Font.GdiCharSet;
			tf = null;  // we don't need text box anymore

			// calculate font based on runtime defaults
			FontFamily family = null;
			try
			{
				// An empty name falls back to a named sans serif font, and a name FontFamily
				// rejects falls back to the generic sans serif family; the stored metric keeps the
				// requested name unless it was empty.
				if (string.IsNullOrEmpty(fontName))
				{
					fontName = @"Microsoft Sans Serif";
                }
				family = new FontFamily(fontName);
			}
			catch (Exception)
            {
				family = new FontFamily(System.Drawing.Text.GenericFontFamilies.SansSerif);
            }
			
			// Warn when the requested style is not available for the font
			if (!family.IsStyleAvailable(fStyle))
            {
				CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.BadFontStyle, ErrorSeverity.Warning, parent.hItem, fStyle.ToString());
            }
				
			// Size is given in points, so the pixel metrics read from the handle follow the
			// resolution of the screen DC.
			Font height   = new Font(family, fontSize, fStyle, GraphicsUnit.Point, mCharacterSet, false);

			// Average Width Calculation - Check set for GDI and True Type
			int avgWidth  = 0;
			int txtHeight = 0;
			// The GetDC returns a reference to the screen
			IntPtr hdc = graphics.GetHdc();
			
			// Select the font handle into the DC to read its metrics; DeleteObject releases it.
			IntPtr hFont = height.ToHfont();
			try
			{
				TEXTMETRIC tm;
				// The previous object is saved so it can be selected back before the handle is
				// deleted.
				IntPtr SelectedFont = SelectObject(hdc, hFont);
				GetTextMetrics(hdc, out tm);
			
				// In GDI the low bit of tmPitchAndFamily is set for variable-pitch fonts, so a
				// clear bit means fixed pitch and the reported average width is used. Otherwise
				// the 52 letters are measured, e.g. a 364 pixel extent gives 364 / 52 = 7.
				if ((tm.tmPitchAndFamily & 1) != 1)
				{
					avgWidth = tm.tmAveCharWidth;
				}
				else
				{
					GetTextExtentPoint(hdc, AVG_SIZE_STR, AVG_SIZE_STR.Length, ref size);
					avgWidth = size.Width/AVG_SIZE_STR.Length;
				}
				
				// Double point height
				txtHeight = tm.tmHeight;
				// Rounds an odd height up to the next even value by integer division: 13 becomes
				// (14 / 2) * 2 = 14, while 14 stays 14.
				txtHeight = ((txtHeight + 1)/2)*2;
				SelectObject(hdc, SelectedFont);
			}
			finally
			{
				// Runs even when metrics fail, releasing both the font handle and the DC.
				DeleteObject(hFont) ;
				graphics.ReleaseHdc(hdc);
			}

			// Example: height 14 and average width 7 give DpiY 84 and DpiX 70.
			subject.SizeRatio.DpiY = txtHeight * 6;
			subject.SizeRatio.DpiX   = avgWidth * 10;
			
			subject.FontName = fontName;
			subject.FontSize = fontSize;
			subject.FontStyle = fStyle;

			return subject;

		}

		#endregion

		#region out
		/// <summary>
		/// Sorts this list in place by property type before writing, so its order also changes for
		/// later Convert and Emit calls; each entry must be a SALPropertyBase.
		/// </summary>
		internal void Save(System.IO.StreamWriter saveFile)
		{
			saveFile.WriteLine(@"<PropertyList>");

			PropertyComparer comparer = new PropertyComparer();
			Sort(comparer);
			foreach (SALPropertyBase property in this) 
			{
				property.Save(saveFile);
			}
			saveFile.WriteLine(@"</PropertyList>");
		}
		#endregion
	}

	class PropertyComparer : IComparer<ISALProperty>
	{

		/// <summary>
		/// Subtracting enum values yields the difference of their underlying values, so properties
		/// sort ascending by PropertyType; List.Sort is not stable, so entries of equal type may
		/// swap.
		/// </summary>
		public  int Compare(ISALProperty x, ISALProperty y)
		{
			return x.Type - y.Type;
		}
	}
}
