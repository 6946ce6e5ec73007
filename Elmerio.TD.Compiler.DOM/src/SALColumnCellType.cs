namespace Elmerio.TD.Compiler.DOM {
	/// <summary>
	/// Valid types for a column in the new SAL_DOM code.
	/// </summary>
	public enum SALColumnCellType {
		/// <summary>
		/// the default value... autodetect at runtime column.
		/// </summary>
		Standard,
		/// <summary>
		/// pop up an image
		/// </summary>
		Picture,
		/// <summary>
		/// treat the column as a clickable raw URL
		/// </summary>
		Hyperlink,
		/// <summary>
		/// treat the column as a number 0-100% complete
		/// </summary>
		Progress,
		/// <summary>
		/// treat as a time
		/// </summary>
		Duration,
		/// <summary>
		/// treat the column contents as a obscured password - normally for editing
		/// </summary>
		Password,
		/// <summary>
		/// treat the column as this string type but pop up an editor box to change it
		/// </summary>
		PopupEdit,
		/// <summary>
		/// Two state with checkbox value
		/// </summary>
		CheckBox,
		/// <summary>
		/// Two state with checkbox value
		/// </summary>
		CheckBoxTitle,
		/// <summary>
		/// Two or more state with radiobutton value
		/// </summary>
		RadioButton,
		/// <summary>
		/// a button on the grid
		/// </summary>
		Button,
		/// <summary>
		/// a simple dropdown list value
		/// </summary>
		DropDownList,
		/// <summary>
		/// a simple datetime value
		/// </summary>
		DateTime // new for DataGrid
	}
}
