/*
 * Holds constants shared across the compiler: attribute name strings, runtime assembly and
 * namespace names, angle-bracket template placeholder tokens and a menu item height.
 * FontSizeMetric groups a font's name, size and style with a FontSizeRatio value.
 */
namespace Elmerio.TD.Compiler.DOM {
	/// <summary>
	/// Common stuff that different parts of the compiler pipeline need to know.
	/// </summary>
	public static class Common {
		#region Attributes
		/// <summary>
		/// Each attribute constant is a plain name string, so editing its text changes every
		/// comparison or output that uses the constant.
		/// </summary>
		public const string ATTRIBUTE_EXTENDEDFORMAT = "ExtendedFormat";
		public const string ATTRIBUTE_WINDOWSTATE = "WindowState";
		public const string ATTRIBUTE_IMAGE = "Image";
		public const string ATTRIBUTE_LEFT = "Left";
		public const string ATTRIBUTE_TOP = "Top";
		public const string ATTRIBUTE_FILENAME = "FileName";
		public const string ATTRIBUTE_DOCK = "Dock";
		public const string ATTRIBUTE_FILL = "Fill";
		public const string ATTRIBUTE_VISIBLE = "Visible";
		public const string ATTRIBUTE_HEADER = "Header";
		public const string ATTRIBUTE_WIDTH = "Width";
		public const string ATTRIBUTE_MULTI_LINE = "Multiline";
		#endregion
		/// <summary>
		/// COUGAR_SAL_ASSEMBLY, EMULATION_NAMESPACE and EMULATION_ASSEMBLY hold the same text but
		/// are separate constants, so changing one leaves the others as they are.
		/// </summary>
		public const string COUGAR_SAL_ASSEMBLY = "Elmerio.TD.Runtime.Wpf.Emulation";
		public const string WINDOWS_SAL_ASSEMBLY = "Elmerio.TD.Runtime.Windows";
		public const string EMULATION_NAMESPACE = "Elmerio.TD.Runtime.Wpf.Emulation";
		public const string SAL_NAMESPACE = "Elmerio.TD.Runtime.Windows";
		public const string EMULATION_DATAGRID_NAMESPACE = "Elmerio.TD.Runtime.Wpf.Emulation.DataGrid";
		public const string SYSTEM_NAMESPACE = "System";
		public const string EMULATION_ASSEMBLY = "Elmerio.TD.Runtime.Wpf.Emulation";
		public const string SYSTEM_ASSEMBLY = "mscorlib";

		#region Visual Studio Data
		/// <summary>
		/// Each token is bracketed so it can be searched for and replaced inside template text.
		/// </summary>
		public const string MANIFEST_TEMPLATE_NAMESPACE = "<namespace>";
		public const string MANIFEST_TEMPLATE_HEIGHT = "<WindowHeight>";
		public const string MANIFEST_TEMPLATE_WIDTH = "<WindowWidth>";
		public const string MANIFEST_TEMPLATE_LEFT = "<WindowLeft>";
		public const string MANIFEST_TEMPLATE_TOP = "<WindowTop>";
		public const string MANIFEST_TEMPLATE_STATE = "<WindowState>";
		public const string MANIFEST_TEMPLATE_DICTIONARIES = "<INSERTDICTIONARIES>";
		public const string MANIFEST_TEMPLATE_RESOURCES = "<INSERTRESOURCES>";

		/// <summary>
		/// As a const, this value is compiled into every assembly that references it.
		/// </summary>
		public const int MENUITEM_HEIGHT = 20;
		#endregion
	}

	/// <summary>
	/// Value type with public fields, so assigning it copies all four fields.
	/// </summary>
	public struct FontSizeMetric {
		public string FontName;
		public int FontSize;
		public System.Drawing.FontStyle FontStyle;
		public DOM.FontSizeRatio SizeRatio;
	}
}
