using System.Linq;
using System.IO;
using cTyphoon = Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM {
	/// <summary>
	/// This is the interface that allows the language to translate the TD object properties
	/// into property values that can be validated and built into DOM properties.
	/// </summary>
	public interface ISALProperty {
		/// <summary>
		/// True when the property was generated and not read from the source.
		/// </summary>
		bool AutoGen { get; } // the property was generated
		/// <summary>
		/// Convert the property into its operating properties for the Emulator.
		/// </summary>
		/// <param name="parent">the object that holds both the property within its Children list and the control that the
		/// properties will be transformed into</param>
		void Convert(ISALDOM parent);
		/// <summary>
		/// Write the control interface to the emulation project.  The target operation depends on the type
		/// of property implementing the ISALProperty interface.
		/// </summary>
		/// <param name="parent">the object that holds both the property within its Children list and the control that the
		/// properties will be transformed into</param>
		void Emit(ISALDOM parent);
		/// <summary>
		/// Emit as IL.
		/// </summary>
		/// <param name="parent"></param>
		void EmitAsIL(ISALDOM parent);
		/// <summary>
		/// The property has been changed since the last save and should be saved when the system saves.
		/// </summary>
		bool IsDirty { get; }
		/// <summary>
		/// It shouldn't be necessary for the compiler to mess with ILValue, but it's here if you want to.
		/// </summary>
		string ILValue { get; }
		/// <summary>
		/// Property action to be taken.
		/// </summary>
		SALPropertyInstruction Instruction { get; set; }
		/// <summary>
		/// Save the property to the .sal file
		/// </summary>
		/// <param name="savefile">output file for the Save</param>
		void Save(StreamWriter savefile);
		/// <summary>
		/// This is the information about where the result of the property set goes.
		/// </summary>
		PropertyTargetInfo TargetInfo { get; set; }
		/// <summary>
		/// type and interpretation of the property.
		/// </summary>
		PropertyType Type { get; set; }
		/// <summary>
		/// Exactly what the TD value is as stored in the property.
		/// </summary>
		string Value { get; set; }
	}

	/// <summary>
	/// Structure for mapping TD property values to Windows and ILEmitted values.
	/// </summary>
	internal struct PropValidValue {
		/// <summary>
		/// The property value as written in the TD source.
		/// </summary>
		internal string TDName; // TD name
		/// <summary>
		/// The number emitted for this value in IL.
		/// </summary>
		internal int ILVal; // IL#
		/// <summary>
		/// The WPF name of the value, such as a color name.
		/// </summary>
		internal string WPFName; // Wpf Colors
		/// <summary>
		/// When true the value is skipped in XAML output.
		/// </summary>
		internal bool ignoreXaml; // skip
	}
	/// <summary>
	/// Tracks whether a relative position still has to be worked out.
	/// </summary>
	public enum RelativePosition {
		NotSet,
		/// <summary>
		/// A value was set but must be worked out again before use.
		/// </summary>
		NotCalculated, // reevaluate
		Calculated // is already set
	}

	/// <summary>
	/// Generic representations for how the property is used in the compiler pipeline.
	/// </summary>
	public enum SALPropertyInstruction {
		/// <summary>
		/// The specified property has a good value, so use it.
		/// </summary>
		UseSpecifiedValue,
		/// <summary>
		/// Use the default value taken from the entry within emulation.  The property is not saved. 
		/// </summary>
		UseDefaultValue,
		/// <summary>
		/// These three values take the value from the parent, from the inherited class or from the
		/// system default, in place of the one written in the source.
		/// </summary>
		UseParentValue,
		UseInheritedValue,
		UseSystemDefaultValue
	}
}
