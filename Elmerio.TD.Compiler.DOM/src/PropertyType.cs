namespace Elmerio.TD.Compiler.DOM {
	/// <summary>
	/// Type of property as seen by the TD compiler.
	/// </summary>
	public enum PropertyType {
		//Common properties
		LocationX=1,LocationY,Width,Height,Title,
		/// <summary>
		/// Numbering starts at 1 with LocationX, so a zero value is not any named property.
		/// </summary>
		FontName,FontSize,FontEnh,AutoCreate,Justify,
		Sorted,
		Datatype,Format,
		Visible,
		ImageStyle,
		/// <summary>
		/// InitialState and WindowState mean the same thing.
		/// </summary>
		InitialState, // same as WindowState 
		Multiline,
		TabStyle,
		ListValues,
		Border,
		InputMask,
		Country,BackgroundColor,TextColor,
		QuickObjectDll,
		ToolTip,
		// Line
		Corners,LineStyle,LineThickness,LineColor,LinesPerRow,
		// Table
		AllowRowSizing,
		// Table
		Discardable,MaxRowsInMemory,
		// Button
		ButtonAppearance,
		// Image
		FileName,TransparentColor,
		// Button
		KeyboardAccelerator,
		// Button
		ImageAlignment,
		// Button
		TextAlignment,
		// Button
		TextImageRelation,
		/// <summary>
		/// FontEnhancement is a separate member from FontEnh above, and they have different
		/// numbers.
		/// </summary>
		FontEnhancement,MultipleSelection,VerticalScroll,HorizontalScroll,
		// Datatype
		StringType,MaxDataLength,
		Editable,AlwaysShowList,AutoFill,
		/// <summary>
		/// Members after the first have no explicit numbers, so inserting one in the middle shifts
		/// every later value and changes any number already stored.
		/// </summary>
		FileStorage,
		PictureFit,
		ScaleWidth,ScaleHeight,TileToParent,
		BorderThickness,BorderColor,
		EnableScroll,
		Orientation,
		StatusBarVisible,
		Resizable,
		ReadOnly,
		ToolbarVisible,
		RulerBarVisible,
		LeftMargin,
		RightMargin,
		TopMargin,
		BottomMargin,
		AllowChildDocking,
		AccessoriesEnabled,
		DisplayStyle,
		Maximizable,
		Minimizable,
		SystemMenu,
		PageWidth,PageHeight,PageCount,
		// Toolbar
		ToolbarSize,
		// Toolbar
		ToolbarPosition,
		DialogType,
		AbsoluteScreenPosition,
		CellType,
		WordWrap,
		// Column
		ColumnWidth,
		// Line
		BeginX,BeginY,EndX,EndY,
		DockingToolbar,
		ShowRoot,
		NormalImage,SelectedImage,
		TrackSelect,HasCheckBox,
		// Tree
		ExpandedPicture,CollapsedPicture,
		IconFile,
		Mode,
		TimeFormat,
		Disabled,
		CheckValue,
		UnCheckValue,
		AutoDropDown,
		IgnoreCase,
		ShowToday,
		ShowNone,
		AllowTextEditing,
		Expand,
		AllowDockToParent,
		/// <summary>
		/// Holds XAML drawn inside the window, for example to display symbols.
		/// </summary>
		Xaml, //This represents a container for any XAML to paint within the window for symbol display etc
		ButtonStyle,
		DockingOrientation,
		XAMLStyle,
		SummaryBar,
		SummaryStatistic,
		BackgroundBrush,
		TextBrush,
		/// <summary>
		/// Holds the chart properties in serialized form.
		/// </summary>
		ChartProps, // serialized chart properties
		FlowDirection,
		ShowWeekNumber,
		HideColumnHeaders,
		/// <summary>
		/// DockOrientation and DockingOrientation are separate members.
		/// </summary>
		DockOrientation
	}
}
