/*
 * Emulates a Windows Forms form on top of a WPF UserControl. Each instance holds its own state:
 * the active control, menus, docking, toolbars, and mnemonic and accelerator maps. Static fields
 * hold state shared by every form: the focused and active form, the drag state and the modal
 * window stack. GetAncestorOfType climbs the WPF element tree from an event's original source,
 * mapping hosting windows back to their Form, so each preview handler can route a WPF event to the
 * emulated IControl it concerns. HandlePreviewKeyDown runs keys through a fixed priority chain,
 * stopping at the first stage that consumes the key.
 */
using System;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Drawing;
using System.Collections.Generic;
using Elmerio.TD.Common;
using System.ComponentModel;
using System.Collections;
using System.Windows.Controls.Primitives;
using ActiproSoftware.Windows.Controls.Docking;
using System.Windows;
using KeyEventHandler=System.Windows.Input.KeyEventHandler;

namespace Elmerio.TD.Runtime.Wpf.Emulation {
	/// <summary>
	/// Form emulation of the Form class in Windows Forms.
	/// </summary>
	/// <seealso cref="MdiChildForm"/>
	/// <seealso cref="ToolBarWindow"/>
	public partial class Form : System.Windows.Controls.UserControl, IControl, System.Windows.IInputElement, IDockingControl, INativeControl
	{
		#region Fields
		internal const int TITLE_BAR_HEIGHT = 38;
		internal const int BORDER_WIDTH = 10;
		internal const int RIBBON_BAR_HEIGHT = 143;
		internal const int MENUBAR_HEIGHT = 28;
		/// <summary>
		/// Control the form keeps focus on: HandleGotFocus moves focus back to it, Tab navigation
		/// replaces it, and the main-window focus handlers raise Leave/LostFocus and Enter/GotFocus
		/// on it.
		/// </summary>
		private IControl activeControl = null;
		private List<Form> ownedForms = new List<Form>();
		internal IFormContainer containingForm = null;
		internal MyDockSite dockSite;
		internal Workspace workspace;
		private System.Windows.Controls.Canvas formCanvas;
		private ToolBarDockSite toolBarDockSite;
		internal List<Form> mdiChildren = new List<Form>();
		private bool mdiChildConfigured = false;
		private bool toolbarConfigured = false;
		private MainMenu menu = null;
		private System.Windows.Controls.Menu clonedMenu = null;
		private bool isShown = true;
		private Ribbon ribbon;
		private Ribbon backupRibbon = null;
		private MouseMode mouseMode;
		private List<Form> activationOrder = new List<Form>();
		/// <summary>
		/// F1 help builds its HelpEventArgs from this point, truncating to integers, so (12.7, 3.2)
		/// becomes (12, 3).
		/// </summary>
		private System.Windows.Point mouseDownPoint = new System.Windows.Point(0, 0);
		private FormWindowState windowState;
		private System.Drawing.Image icon;
		bool logEvents = true;
		private bool initialFocusSet = false;
		/// <summary>
		/// Searched in list order for a key gesture. The first item whose HandleKeyGesture returns
		/// true ends key handling.
		/// </summary>
		private List<ImageMenuItem> menuItems = new List<ImageMenuItem>();
		private List<IControl> allControls = new List<IControl>();
		internal bool autoScroll = true;
		private bool toolbarVisible = false;
		private DockStyle dockStyle = DockStyle.None;
		internal MyScroller scroller = null;
		internal bool verticalScroll = false;
		internal bool horizontalScroll = false;
		protected System.Windows.Input.ICommand Cascade = null;
		protected System.Windows.Input.ICommand TileVertically = null;
		protected System.Windows.Input.ICommand TileHorizontally = null;
		private bool isEmbedded = false;
		/// <summary>
		/// A Form with this flag set does not count as a Form in IsMatchingType and does not stop
		/// ancestor walks, so lookups pass through it to the form that encloses it.
		/// </summary>
		private bool isBaseForm = false;
		private List<PropertyOverride> propertyOverrides = new List<PropertyOverride>();

		private ControlList controls;
		private bool ignoreEvents = false;
		private bool showInTaskbar = true;
		internal StatusBar statusBar;
		private bool hasStatusBar = false;
		private bool loaded = false;
		private bool loading = false;
		private System.Drawing.Color backColor;
		private System.Drawing.Color foreColor;
		internal ToolBar toolbar;
		/// <summary>
		/// Mnemonic and accelerator tables keyed by WPF Key. The accelerator and label tables are
		/// consulted in HandlePreviewKeyDown; a key may list several buttons, but only the first
		/// one is clicked.
		/// </summary>
		private IDictionary<System.Windows.Input.Key, List<RadioButton>> mnemonicsToRadioButtons = new Dictionary<System.Windows.Input.Key, List<RadioButton>>();
		private IDictionary<System.Windows.Input.Key, List<Button>> mnemonicsToButtons = new Dictionary<System.Windows.Input.Key, List<Button>>();
		private IDictionary<System.Windows.Input.Key, List<Button>> acceleratorToButtons = new Dictionary<System.Windows.Input.Key, List<Button>>();
		private IDictionary<System.Windows.Input.Key, IControl> labelMnemonics = new Dictionary<System.Windows.Input.Key, IControl>();
		private FormBorderStyle formBorderStyle = FormBorderStyle.FixedSingle;
		private string title;
		private bool minimizeBox = true;
		private bool maximizeBox = true;
		private bool controlBox = false;
		private bool resizable = true;
		private double left = 0.0;
		private double top = 0.0;
		internal bool isCompletelyOpen = false;
		private ToolBar simpleToolBar;
		private bool hasRealMenubar = false;
		private Form owner;
		private IDictionary<long, IControl> numberToIControl = new Dictionary<long, IControl>();
		private IDictionary<IControl, long> iControlToNumber = new Dictionary<IControl, long>();
		private System.Windows.Controls.ContextMenu toolWindowMenu = new System.Windows.Controls.ContextMenu();
		private Splitter splitter;
		private MenuDecorator menuDecorator;
		private bool configuringDocking = false;
		internal DockingOrientationEnum _dockingOrientation = DockingOrientationEnum.All;

		private DockingForm dockTabToolWindow;
		private System.EventHandler startupPageLayoutHandler;
		private ImageMenuItem windowsMenu;
		internal MdiLayout mdiLayout;
		private TabControl dockTabControl;
		private int initialWindowsMenuItemCount;
		private IButtonControl acceptButton;
		private System.Collections.Generic.HashSet<NamedToolBar> namedToolbars = new System.Collections.Generic.HashSet<NamedToolBar>();
		
		#endregion

		/// <summary>
		/// Set when drag feedback comes from a Telerik grid header cell, so the drop, over, enter
		/// and leave handlers ignore that header drag. It is cleared by the next feedback event
		/// from anywhere else.
		/// </summary>
		private bool ignoreDragDrop = false;
		/// <summary>
		/// Form whose active control gets focus restoration and whose menu items are checked by the
		/// main-window key hook. It is set in HandleGotFocus and when a key opens a form.
		/// </summary>
		private static Form focusForm;
		internal static Form activeForm;
		/// <summary>
		/// While true, each new form hooks the main window's keyboard focus and key-down events in
		/// its constructor.
		/// </summary>
		private static bool firstForm = true;
		internal static BrowserDesktop desktop = null;
		private static Form desktopForm = null;
		/// <summary>
		/// Implementation of a stack of modal windows.
		/// </summary>
		internal static Stack<System.Windows.Window> modalWindows = new Stack<System.Windows.Window>();
		private static System.Windows.Controls.Page startupPage = null;
		private static StandardForm startupWindow = null;
		/// <summary>
		/// Last keyboard device seen by HandlePreviewKeyDown; it is passed to the status bar so it
		/// can refresh.
		/// </summary>
		private static System.Windows.Input.KeyboardDevice keyboard = null;
		/// <summary>
		/// Shared by all forms. The first DragEnter of a drag sets it, so OnDragStart fires once
		/// per drag; a drop clears it.
		/// </summary>
		private static bool dragging = false;
		/// <summary>
		/// Effects last reported by DragOver, DragEnter, DragLeave or GiveFeedback. They are copied
		/// onto the arguments of the asynchronous drop.
		/// </summary>
		private static System.Windows.DragDropEffects dragDropEffects;
		/// <summary>
		/// Text box under the pointer when a drag starts on an ExtendedDataGrid; it stays null for
		/// other controls.
		/// </summary>
		private static System.Windows.Controls.TextBox dragEditor = null;
		private static bool allowNoForms = false;
		private static List<Form> openForms = new List<Form>();
		private static string statusBarText = string.Empty;
		private static bool statusBarsVisible = true;
		private static bool forcingFocus = false;
		private static bool handlingDispatchErr = false;
		/// <summary>
		/// Form that contains the source of the latest key-down. It is cleared when a button
		/// accelerator fires.
		/// </summary>
		private static Form keyDownForm;
		/// <summary>
		/// Ordered active brush first, then inactive, the same order used by glassWindowKeys below.
		/// </summary>
		internal static System.Windows.ResourceKey[] actiproWindowKeys = new System.Windows.ResourceKey[]
		{
			ActiproSoftware.Windows.Controls.Docking.Themes.DockingCommonDictionary.WindowTitleBarBackgroundActiveBrushKey,
			ActiproSoftware.Windows.Controls.Docking.Themes.DockingCommonDictionary.WindowTitleBarBackgroundInactiveBrushKey
		};
		internal static string[] glassWindowKeys = new string[]
		{
			"SelectedGlassTitleBarBrush",
			"GlassTitleBarBrush"
		};

		#region Methods

		static Form()
		{
			// Off by default, so Enter is not treated as Tab by HandlePreviewKeyDown unless a form
			// turns it on.
			MapEnterToTab = false;
		}

		#region Constructor

		/// <summary>
		/// Default Form class constructor.
		/// </summary>
		public Form()
			: base()
		{
			// In the designer no size, load or main-window handlers are attached. The commands,
			// toolbar trays and style below are still set up.
			if (!DesignerProperties.GetIsInDesignMode(this))
			{
				if (firstForm)
				{
					// The main window's events are routed to this instance.
					// HandleMainGotKeyboardFocus acts only when this form is focusForm and not
					// contained in another form; the key hook reads the static focusForm.
					System.Windows.Window window = System.Windows.Application.Current.MainWindow;
					window.PreviewGotKeyboardFocus += new KeyboardFocusChangedEventHandler(HandleMainGotKeyboardFocus);
					window.LostKeyboardFocus += new KeyboardFocusChangedEventHandler(HandleMainLostKeyboardFocus);
					window.PreviewKeyDown += new System.Windows.Input.KeyEventHandler(HandleMainPreviewKeyDown);
				}
				SizeChanged += new SizeChangedEventHandler(OnSizeChanged);
				Loaded += new RoutedEventHandler(OnLoaded);
			}

			Cascade = new CascadeCommand(this);
			TileVertically = new TileVerticallyCommand(this);
			TileHorizontally = new TileHorizontallyCommand(this);
			SnapsToDevicePixels = true;

			//- set toolbar position
			ToolBarPosition = ToolBarPosition.Top;

			ToolBarSize = int.MinValue;  
			IsTopLevelGrid = false;

			// Kept in a field so the form holds a single delegate instance for the startup page's
			// LayoutUpdated event.
			startupPageLayoutHandler = new System.EventHandler(startupPage_LayoutUpdated);

			//- Init NamedToolBarTray variables here
			LeftToolbarTray = new NamedToolBarTray(Dock.Left);
			// One named tray per dock edge; all four exist from construction.
			RightToolbarTray = new NamedToolBarTray(Dock.Right);
			TopToolbarTray = new NamedToolBarTray(Dock.Top);
			BottomToolbarTray = new NamedToolBarTray(Dock.Bottom);

			Wpf.Emulation.Application.InitializeStyle(this);
			Log("Create " + GetType().Name);
		}

		/// <summary>
		/// A request for typeof(Form) matches only non-base forms. Any other type matches by
		/// IsAssignableFrom, so subclasses and interface implementers count. obj must be non-null.
		/// </summary>
		private static bool IsMatchingType(object obj, Type type)
		{
			if (type == typeof(Form))
			{
				return obj is Form && !((Form)obj).isBaseForm;
			}
			return type.IsAssignableFrom(obj.GetType());
		}

		private static IControl GetIControl(object obj)
		{
			// Form itself implements IControl, so the walk ends at the enclosing form at the
			// latest once it reaches one; a focus or drag on bare form area yields the form.
			return (IControl)GetAncestorOfType(obj, typeof(IControl));
		}

		public static object GetAncestorOfType(object obj, Type type)
		{
			// Stops at the first non-base form, so a lookup never escapes into a containing form.
			return GetAncestorOfType(obj, type, true);
		}

		public static object GetAncestorOfType(object obj, Type type, bool stopAtForm)
		{
			// Content elements (for example a Run) walk their Parent chain without testing the
			// start element itself. When a parent is a FrameworkElement, the search restarts there
			// through the element branch below; for example, a Run inside a TextBlock hands off to
			// the TextBlock.
			if (obj is System.Windows.FrameworkContentElement)
			{
				System.Windows.ContentElement element =
					obj as System.Windows.FrameworkContentElement;
				while (element != null)
				{
					object parent = ((System.Windows.FrameworkContentElement)element).Parent;
					if (parent == null)
					{
						element = null;
					}
					else
					{
						if (IsMatchingType(parent, type))
						{
							return parent;
						}
						else if (parent is System.Windows.FrameworkContentElement)
						{
							element = parent as System.Windows.FrameworkContentElement;
						}
						else if (parent is System.Windows.FrameworkElement)
						{
							return GetAncestorOfType(parent, type, stopAtForm);
						}
						else
						{
							element = null;
						}
					}
				}

				// Reached when a parent is null or is neither kind of framework element.
				return null; // not found
			}

			System.Windows.FrameworkElement obj_ = obj as System.Windows.FrameworkElement;

			// Once the walk has passed a non-base form, MdiChildForm and BrowserForm hosts are no
			// longer redirected to their Form, so the walk continues up through the host window's
			// own tree.
			bool cameFromForm = false;

			if (obj_ is System.Windows.Controls.ListViewItem)
			{
				// A WPF ListViewItem container holds an emulation ListViewItem as content; the
				// walk starts from its ListView instead.
				ListViewItem lvi = ((System.Windows.Controls.ListViewItem)obj_).Content as ListViewItem;
				obj_ = lvi.ListView;
			}
			
			// The start element is tested first, so an object that already matches is returned
			// unchanged. The loop ends on a match or when no further parent is found, returning
			// null.
			while (obj_ != null && !IsMatchingType(obj_, type))
			{
				// With stopAtForm set, passing a non-base form without a match yields null. The
				// form itself was already tested by the loop condition.
				if (stopAtForm && obj_ is Form && !((Form)obj_).isBaseForm) return null;

				if (obj_ is Form && !((Form)obj_).isBaseForm) cameFromForm = true;

				// Falls back to TemplatedParent so parts built from a control template still reach
				// their owner.
				System.Windows.DependencyObject parent = obj_.Parent ?? obj_.TemplatedParent;
				if (obj_ is NavigationPane && parent == null)
				{
					// A detached NavigationPane continues at its NavigationBar.
					obj_ = ((NavigationPane)obj_).NavigationBar;
				}
				else
				{
					if (parent == null)
					{
						// With neither a logical nor a templated parent, Utils.FindVisualParent is
						// tried for an ExtendedDataGrid and then for a WPFHost.
						parent = Utils.FindVisualParent<Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid>(obj_);
					}
					if (parent == null)
					{
						parent = Utils.FindVisualParent<WPFHost>(obj_);
					}
					// A Button inside a NavigationPane climbs to the pane's NavigationBar, unless
					// the pane is itself a Button.
					if (obj_ is System.Windows.Controls.Button && parent is NavigationPane && !(parent is Button))
					{
						parent = ((NavigationPane)parent).NavigationBar;
					}
					obj_ = parent as System.Windows.FrameworkElement;
					// Hosting windows are swapped for the Form they carry unless the caller asked
					// for that window type. For example, asking for typeof(Form) from inside a
					// StandardForm jumps to StandardForm.Form, which then matches.
					if (obj_ is MdiChildForm && !cameFromForm && type != typeof(MdiChildForm))
					{
						obj_ = ((MdiChildForm)obj_).Form;
					}
					else if (obj_ is BrowserForm && !cameFromForm && type != typeof(BrowserForm))
					{
						obj_ = ((BrowserForm)obj_).Form;
					} 
					else if (obj_ is ToolBarWindow &&
						type != typeof(System.Windows.Window) &&
						type != typeof(StandardForm) &&
						type != typeof(ActiproSoftware.Windows.Controls.Docking.Primitives.RaftingWindow))
					{
						obj_ = ((ToolBarWindow)obj_).Form;
					}
					else if (
						obj_ is StandardForm &&
						type != typeof(System.Windows.Window) &&
						type != typeof(StandardForm) &&
						type != typeof(ActiproSoftware.Windows.Controls.Docking.Primitives.RaftingWindow) &&
						type != typeof(BrowserForm))
					{
						obj_ = ((StandardForm)obj_).Form;
					}
					else if (obj_ is System.Windows.Controls.ListViewItem && !type.IsAssignableFrom(typeof(System.Windows.Controls.ListViewItem)))
					{
						// A ListViewItem met mid-walk is swapped for its emulation ListView,
						// unless the caller asked for ListViewItem.
						System.Windows.Controls.ListViewItem lvi = obj_ as System.Windows.Controls.ListViewItem;
						ListViewItem lvi_ = lvi.Content as ListViewItem;
						obj_ = lvi_.ListView;
					}
				}
			}
			return obj_;
		}

		public static bool HasAncestorOfType(object obj, System.Type type)
		{
			// Uses the stopAtForm overload, so an ancestor outside the nearest non-base form is
			// not found.
			return GetAncestorOfType(obj, type) != null;
		}

		private void host_PrimaryWindowChanged(object sender, ActiproSoftware.Windows.Controls.Docking.DockingWindowPropertyChangedRoutedEventArgs e)
		{
		}

		/// <summary>
		/// Empty virtual hook; derived forms can override it.
		/// </summary>
		public virtual void HandleClosed()
		{
		}
		#endregion

		#region IControl_Related_Methods

		/// <summary>
		/// Handles the preview Drop event.
		/// </summary>
		/// <param name="sender">sender object.</param>
		/// <param name="arg">Drag event arguments.</param>
		/// <remarks>
		/// The drop is delivered asynchronously to the control under the mouse.
		/// </remarks>
		internal void HandlePreviewDrop(object sender, System.Windows.DragEventArgs arg)
		{
			if (ignoreDragDrop) return;
			IControl control = GetIControl(arg.OriginalSource);
			if (control != null)
			{
				// MDI children and embedded forms leave the drop unhandled here.
				if (MdiParent != null || isEmbedded) return;
				// Cleared so the next DragEnter starts a new drag and raises OnDragStart again.
				dragging = false;
				Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs myArgs =
					new Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs(control, arg);
				// The drop event itself carries no reliable effect here, so the effects from the
				// latest drag event are reused.
				myArgs.Effect = dragDropEffects;
				if (control is TreeView)
				{
					((TreeView)control).DropNode = GetAncestorOfType(arg.OriginalSource, typeof(TreeNode)) as TreeNode;
				}
				// Queued on the dispatcher, so the control's OnDragDrop runs after the WPF drop
				// routing returns. arg.Handled is never set here.
				this.Dispatcher.BeginInvoke((System.Action)(() => {
					control.OnDragDrop(myArgs);
				}));
			}
		}

		/// <summary>
		/// Handles DragOver window messages.
		/// </summary>
		/// <param name="sender">sender object</param>
		/// <param name="arg">Drag event arguments.</param>
		/// <remarks>
		/// Occurs when a drag-and-drop operation is in progress.
		/// </remarks>
		internal void HandlePreviewDragOver(object sender, System.Windows.DragEventArgs arg)
		{
			if (ignoreDragDrop) return;
			IControl control = GetIControl(arg.OriginalSource);
			if (control != null)
			{
				if (MdiParent != null || isEmbedded) return;
				if (control is TreeView)
				{
					((TreeView)control).DropNode = GetAncestorOfType(arg.OriginalSource, typeof(TreeNode)) as TreeNode;
				}
				control.OnDragOver(
					new Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs(control, arg));
				// Read after the control's handler runs, so whatever effects the event then
				// carries are kept for the drop.
				dragDropEffects = arg.Effects;
				arg.Handled = true;
			}
		}

		/// <summary>
		/// Handles DragLeave window messages.
		/// </summary>
		/// <param name="sender">sender object.</param>
		/// <param name="arg">Drag event arguments.</param>
		/// <remarks>
		/// The mouse is leaving a particular control's drop area.
		/// </remarks>
		internal void HandlePreviewDragLeave(object sender, System.Windows.DragEventArgs arg)
		{
			if (ignoreDragDrop) return;
			IControl control = GetIControl(arg.OriginalSource);
			if (control != null)
			{
				if (MdiParent != null || isEmbedded) return;
				if (control is TreeView)
				{
					((TreeView)control).DropNode = GetAncestorOfType(arg.OriginalSource, typeof(TreeNode)) as TreeNode;
				}
				control.OnDragLeave(
					new Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs(control, arg));
				dragDropEffects = arg.Effects;
				arg.Handled = true;
			}
		}

		/// <summary>
		/// Handles DragEnter window messages.
		/// </summary>
		/// <param name="sender">sender object.</param>
		/// <param name="arg">Drag event arguments.</param>
		/// <remarks>
		/// The mouse is entering a particular control's drop area; the first
		/// time in a drag operation the drag start is reported as well.
		/// </remarks>
		internal void HandlePreviewDragEnter(object sender, System.Windows.DragEventArgs arg)
		{
			if (ignoreDragDrop) return;
			IControl control = GetIControl(arg.OriginalSource);
			if (control != null)
			{
				if (MdiParent != null || isEmbedded) return;
				// Only the first DragEnter of a drag reports the start. Later enters on other
				// controls skip straight to OnDragEnter.
				if (!dragging)
				{
					dragging = true;
					control.OnDragStart(
						new Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs(control, arg));
					if (control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid)
					{
						dragEditor = GetAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.TextBox)) as System.Windows.Controls.TextBox;
					}
					else if (control is TreeView)
					{
						((TreeView)control).DropNode = GetAncestorOfType(arg.OriginalSource, typeof(TreeNode)) as TreeNode;
					}
				}
				control.OnDragEnter(
					new Elmerio.TD.Runtime.Wpf.Emulation.DragEventArgs(control, arg));
				dragDropEffects = arg.Effects;
				arg.Handled = true;
			}
		}

		/// <summary>
		/// Handles GotFocus window messages.
		/// </summary>
		/// <param name="sender">sender object.</param>
		/// <param name="arg">GotFocus event arguments.</param>
		/// <remarks>
		/// Occurs when the input focus moves into the form.
		///
		/// The focus is moved back to the active control of the focused form
		/// when that control is enabled.
		/// </remarks>
		internal void HandleGotFocus(object sender, System.Windows.RoutedEventArgs arg)
		{
			// Both lookups run before the early return, and both start from the original source,
			// not from this form.
			IControl control = GetIControl(arg.OriginalSource);
			Form form = FindForm(arg.OriginalSource);

			if (MdiParent != null || isEmbedded) return;

			// Focus landing on a menu item changes neither focusForm nor the active control.
			if (arg.Source is System.Windows.Controls.MenuItem ||
				arg.OriginalSource is System.Windows.Controls.MenuItem)
			{
				return;
			}
			//- skip handling menu/ribbon clicks of the MDI form in the main window, 
			if (form != null && form.IsMdiContainer && 
				(HasAncestorOfType(arg.OriginalSource, typeof(Ribbon)) ||
				HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.Menu))))
			{
				return;
			}
			if (control is TreeView && HasAncestorOfType(arg.OriginalSource, typeof(TreeNode)))
			{
				return;
			}
			// Focus on the form itself makes it focusForm and the active form. It also activates
			// its container, and updates the MDI parent title when the MDI child window is not
			// selected.
			if (control != null && form == control)
			{
				focusForm = form;
				ActiveForm = form;
				if (form.containingForm != null)
				{
					form.containingForm.Activate();
					if (form.containingForm.FormType == ParentFormType.MdiChildForm && !((MdiChildForm)form.containingForm).IsSelected)
					{
						form.UpdateMDIParentTitle();
					}
				}
			}
			// When focus lands on a control other than the remembered one, there are three
			// outcomes. A grid in edit mode on focusForm becomes the active control; otherwise an
			// enabled remembered control takes focus back; otherwise, within focusForm, the new
			// control becomes active.
			if (control != null && focusForm != null && control != focusForm.activeControl && focusForm.activeControl != null)
			{
				if (control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid &&
					((Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid)control).IsInEditMode &&
					form == focusForm)
				{
					form.activeControl = control;
				}
				else if (focusForm.activeControl.Enabled)
				{
					DoFocus(focusForm.activeControl);
				}
				else
				{
					if (form == focusForm)
					{
						form.activeControl = control;
					}
				}
			}
		}

		private void HandleMainLostKeyboardFocus(object sender, System.Windows.Input.KeyboardFocusChangedEventArgs arg)
		{
			// Only for a form with no containing form, and only when focus leaves the main window
			// for nothing (NewFocus null). The active control then gets Leave and LostFocus, in
			// that order, and label editing stops.
			if (containingForm == null &&
				activeControl != null &&
				arg.NewFocus == null)
			{
				System.EventArgs e = new System.EventArgs();
				activeControl.OnLeave(e);
				activeControl.OnLostFocus(e);
				LabelEditor.StopEditing();
			}
		}

		/// <summary>
		/// Handles the PreviewGotKeyboardFocus event of the main window.
		/// </summary>
		/// <param name="sender">sender object.</param>
		/// <param name="arg">Keyboard focus change event arguments.</param>
		/// <remarks>
		/// When the keyboard focus returns to the application, the active control
		/// of the focused form is notified that it has been entered again.
		/// </remarks>
		private void HandleMainGotKeyboardFocus(object sender, System.Windows.Input.KeyboardFocusChangedEventArgs arg)
		{
			// The mirror of the lost-focus handler. It fires only for focusForm, when focus
			// returns from nowhere, and not while the static forcingFocus is set.
			if (this == focusForm &&
				containingForm == null &&
				activeControl != null &&
				arg.OldFocus == null &&
				!forcingFocus)
			{
				System.EventArgs e = new System.EventArgs();
				activeControl.OnEnter(e);
				activeControl.OnGotFocus(e);
				activeControl.Focused = true;
				MarkControlActivated();
			}
		}

		private void HandleMainPreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs arg)
		{
			if (focusForm != null)
			{
				// Menu shortcuts of the focused form are checked at window level, before the
				// element-level preview handlers run.
				foreach (ImageMenuItem item in focusForm.menuItems)
				{
					if (item.HandleKeyGesture(arg))
					{
						arg.Handled = true;
						return;
					}
				}
			}
		}

		private void HandleMouseEnter(object sender, System.Windows.Input.MouseEventArgs arg)
		{
			IControl control = GetIControl(arg.OriginalSource);
			if (control != null)
			{
				control.OnMouseEnter(new System.EventArgs());
			}
		}

		/// <summary>
		/// Handles GiveFeedback window messages.
		/// </summary>
		/// <param name="sender">sender object.</param>
		/// <param name="arg">GiveFeedbackEventArgs event arguments.</param>
		/// <remarks>
		/// Occurs every time the mouse is moved while a drag-and-drop operation
		/// is in effect, to give visual feedback.
		/// </remarks>
		/// <seealso cref="GiveFeedbackEventArgs"/>
		internal void HandlePreviewGiveFeedback(object sender,
									System.Windows.GiveFeedbackEventArgs arg)
		{
			// A drag started on a grid header cell sets ignoreDragDrop, so the other drag handlers
			// skip it.
			if (arg.OriginalSource is Telerik.Windows.Controls.GridView.GridViewHeaderCell)
			{
				ignoreDragDrop = true;
				return;
			}
			IControl control = GetIControl(arg.OriginalSource);
			if (control != null)
			{
				if (MdiParent != null || isEmbedded) return;
				control.OnGiveFeedback(
					new GiveFeedbackEventArgs(arg));
				dragDropEffects = arg.Effects;
			}
			// Any feedback not from a header cell re-enables drag handling, even when no IControl
			// is found.
			ignoreDragDrop = false;
		}

		/// <summary>
		/// Handles PreviewKeyDown window messages.
		/// </summary>
		/// <param name="sender">sender object.</param>
		/// <param name="arg">KeyEvent arguments.</param>
		/// <remarks>
		/// Handles the accept and cancel buttons, F2 label editing of tree nodes,
		/// menu and ribbon mnemonics, control mnemonics, button accelerators,
		/// label mnemonics, menu shortcuts, TAB (and optionally ENTER) navigation,
		/// F1 help and finally delivers the key to the form and the control.
		/// </remarks>
		internal void HandlePreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs arg)
		{
			System.Windows.Input.ModifierKeys modifier = arg.KeyboardDevice.Modifiers;
			IControl control = GetIControl(arg.OriginalSource);
			// The keyboard and keyDownForm are updated before any early return, so the status bar
			// refresh and later code see this key.
			keyboard = arg.KeyboardDevice;
			keyDownForm = FindForm(arg.OriginalSource);

			if (statusBar != null)
				statusBar.Refresh(keyboard);

			// Return with an accept button, and Escape with a cancel button, win over every later
			// stage, including the focused control's own handling.
			if (arg.Key == System.Windows.Input.Key.Return && AcceptButton != null)
			{
				AcceptButton.PerformClick();
				arg.Handled = true;
				return;
			}

			if (arg.Key == System.Windows.Input.Key.Escape && CancelButton != null)
			{
				CancelButton.PerformClick();
				arg.Handled = true;
				return;
			}

			// Following handles F2 for tree nodes
			if (arg.Key == System.Windows.Input.Key.F2 && control != null &&
				control is TreeView)
			{
				TreeView treeView = control as TreeView;
				TreeNode node = GetAncestorOfType(arg.OriginalSource, typeof(TreeNode)) as TreeNode;
				// Editing starts only on the selected, editable node that is not already editing.
				// Nothing here returns, so the key continues down the chain.
				if (node != null && node == treeView.SelectedNode &&
					!node.IsEditing && node.Editable)
				{
					node.BeginEdit();
				}
			}

			if (menu != null)
			{
				if (menu.HandleMnemonics(arg))
				{
					arg.Handled = true;
					return;
				}
			}
			else if (ribbon != null)
			{
				// Ribbon mnemonics are tried only when the form has no MainMenu.
				if (ribbon.HandleMnemonics(arg))
				{
					arg.Handled = true;
					return;
				}
			}
			// Now let's check for control mnemonics.
			if (HandleMnenonic(modifier, arg.SystemKey))
			{
				arg.Handled = true;
				return;
			}

			// Next, the accelerators for buttons like Ctrl+A for Add, F1 for Help.
			if (modifier != System.Windows.Input.ModifierKeys.Alt &&
				ActiveForm != null)
			{
				// Accelerators are skipped when exactly Alt is held. Key.System is resolved to
				// SystemKey so that keys WPF reports as system keys still match. The loop returns
				// after the first button, so only one button is clicked.
				List<Button> buttons;

				if (ActiveForm.acceleratorToButtons.TryGetValue
					(arg.Key == System.Windows.Input.Key.System ? arg.SystemKey : arg.Key, out buttons))
				{
					foreach (Button button in buttons)
					{
						button.DoOnClick();
						arg.Handled = true;
						keyDownForm = null;
						return;
					}
				}
			}
			// After that, look for label mnemonics
			IControl label;
			// Label mnemonics need exactly Alt and are keyed by SystemKey, because Alt
			// combinations arrive as Key.System.
			if (modifier == System.Windows.Input.ModifierKeys.Alt &&
				ActiveForm != null &&
				ActiveForm.labelMnemonics.TryGetValue(arg.SystemKey, out label))
			{
				DoFocus(label);
				arg.Handled = true;
				return;
			}
			if (control == null && arg.OriginalSource is StandardForm)
			{
				// Keys on a bare StandardForm are routed to its form's active control when it has
				// one.
				StandardForm origSource = arg.OriginalSource as StandardForm;
				if (origSource.Form != null)
					control = origSource.Form.activeControl;
			}
			// Next, handle control navigation
			if (control != null)
			{
				KeyEventArgs keyArgs = new KeyEventArgs(arg, control);
				int tabIndex = control.TabIndex;
				// Alt, Ctrl, Shift and the arrow keys count as modifiers here. They still get
				// KeyDown, but OnKeyPress is not raised for them further down.
				bool isModifier = arg.Key == System.Windows.Input.Key.LeftAlt ||
					arg.Key == System.Windows.Input.Key.LeftCtrl ||
					arg.Key == System.Windows.Input.Key.LeftShift ||
					arg.Key == System.Windows.Input.Key.RightAlt ||
					arg.Key == System.Windows.Input.Key.RightCtrl ||
					arg.Key == System.Windows.Input.Key.RightShift ||
					arg.Key == System.Windows.Input.Key.Left ||
					arg.Key == System.Windows.Input.Key.Right ||
					arg.Key == System.Windows.Input.Key.Up ||
					arg.Key == System.Windows.Input.Key.Down;

				control.FindForm();
				// Check first if the form is open
				if (!IsOpen)
				{
					// The first key reaching an unopened form marks it open, focused and
					// activated, and configures the MDI parent menu.
					IsOpen = true;

					focusForm = this;
					MarkActivated();

					ConfigureMdiParentMenu();
				}

				// MDI children and embedded forms stop here. Menu gestures and key delivery are
				// done by the form that handles the event.
				if (MdiParent != null || isEmbedded) return;
				// Menu gestures of this form are tried first, then those of the active MDI child.
				// A match returns without setting Handled.
				foreach (ImageMenuItem item in menuItems)
				{
					if (item.HandleKeyGesture(arg))
					{
						return;
					}
				}
				if (ActiveMdiChild != null)
				{
					foreach (ImageMenuItem item in ActiveMdiChild.menuItems)
					{
						if (item.HandleKeyGesture(arg))
						{
							return;
						}
					}
				}
				// Enter acts as Tab only when MapEnterToTab is on and HandlesEnter reports that
				// neither the control nor the source handles Enter itself.
				if (arg.Key == System.Windows.Input.Key.Tab ||
					(arg.Key == System.Windows.Input.Key.Return && MapEnterToTab && !HandlesEnter(control, arg.OriginalSource)))
				{
					// Grids manage their own cells. Tab raises KeyDown and KeyPress, and calls
					// TabPressed only without Shift. A mapped Enter just refreshes the data view.
					// Neither case moves focus or sets Handled.
					if (control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid)
					{
						Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid grid = control as Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid;
						grid.UpdateDataView();
						if (arg.Key == System.Windows.Input.Key.Tab)
						{
							control.OnKeyDown(keyArgs);
							control.OnKeyPress(keyArgs);
							if ((modifier & System.Windows.Input.ModifierKeys.Shift) == 0)
								grid.TabPressed(grid.SelectedIndex, grid.SelectedColumnIndex);
							return;
						}
						return;
					}
					// Next, set new focus
					System.ComponentModel.CancelEventArgs cancelArgs =
						new System.ComponentModel.CancelEventArgs();
					// Only Shift alone goes backwards, so Ctrl+Shift+Tab still picks NextControl.
					bool findPrevious = modifier == System.Windows.Input.ModifierKeys.Shift;
					IControl nextControl = (findPrevious ? this.PreviousControl : this.NextControl);
					System.EventArgs empty = new System.EventArgs();
					TabControl tabControl = null;
					// Handle movement of control+tab key combinations
					if ((modifier & System.Windows.Input.ModifierKeys.Alt) == System.Windows.Input.ModifierKeys.Alt)
					{
						// Alt+Tab is left unhandled.
						return;
					}
					// Ctrl+Tab inside a tab control with one page or none consumes the key and
					// does nothing else.
					if ((modifier & System.Windows.Input.ModifierKeys.Control) == System.Windows.Input.ModifierKeys.Control)
					{
						tabControl = GetAncestorOfType(control, typeof(TabControl)) as TabControl;
						if (tabControl != null && tabControl.TabCount <= 1)
						{
							arg.Handled = true;
							return;
						}
					}
					// Alert the active control that we're changing focus, we have
					// to do it after the skip conditions.
					if (arg.Key == System.Windows.Input.Key.Tab)
					{
						// KeyDown and KeyPress reach the old control only for a real Tab, not for
						// a mapped Enter. This happens after the skip checks, so skipped keys
						// raise nothing.
						control.OnKeyDown(keyArgs);
						control.OnKeyPress(keyArgs);
					}
					// A validation handler that cancels keeps focus on the current control and
					// consumes the key.
					control.OnValidating(cancelArgs);
					if (cancelArgs.Cancel)
					{
						arg.Handled = true;
						return;
					}

					LabelEditor.StopEditing();

					control.OnLostFocus(empty);
					control.Focused = false;
					// Tabbing onto a TabControl lands on its selected page's FocusControl, or on
					// the page when that is null.
					if (nextControl is TabControl)
					{
						TabPage tabPage = ((TabControl)nextControl).SelectedTab;
						nextControl = tabPage.FocusControl;
						if (nextControl == null)
						{
							nextControl = tabPage;
						}
					}
					// With control+tab we move to the next tab page.
					if (tabControl != null)
					{
						// Ctrl+Tab moves to the next page. Only when that page has a first control
						// is the page selected, events flushed, SelectedIndexChanged raised and
						// the page focused; otherwise nextControl becomes the page, without
						// selecting it.
						TabPage tabPage = tabControl.NextPage();
						if ((nextControl = tabPage.FirstControl) != null)
						{
							tabControl.SelectedTab = tabPage;
							Utils.FlushEvents();
							tabControl.OnSelectedIndexChanged(empty);
							tabPage.DoFocus();
						}
						else
							nextControl = tabPage;
					}
					// Stored on focusForm rather than on this form, so the remembered control
					// follows the form that owns focus.
					focusForm.activeControl = nextControl;
					MarkControlActivated();
					// A null next control leaves nothing focused, but the key is still consumed.
					if (nextControl != null)
					{
						nextControl.OnGotFocus(empty);
						nextControl.Focused = true;
						DoFocus(nextControl);
					}
					arg.Handled = true;
					return;
				}
				// Return commits and Escape cancels a running label edit; in both cases the key
				// continues to the stages below.
				if (arg.Key == System.Windows.Input.Key.Return &&
					HasAncestorOfType(arg.OriginalSource, typeof(LabelEditor)))
				{
					LabelEditor.StopEditing();
				}
				else if (arg.Key == System.Windows.Input.Key.Escape &&
					HasAncestorOfType(arg.OriginalSource, typeof(LabelEditor)))
				{
					LabelEditor.CancelEditing();
				}
				else if (activeForm != null && (control == activeForm.activeControl) &&
					control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid)
				{
					// Up or Down in the active grid commits the cell edit, except in drop-down and
					// popup-edit columns. It returns without setting Handled, so the grid still
					// moves the row.
					if (arg.Key == System.Windows.Input.Key.Up ||
						arg.Key == System.Windows.Input.Key.Down)
					{
						Telerik.Windows.Controls.GridView.GridViewCell cell =
							GetAncestorOfType(arg.OriginalSource,
							typeof(Telerik.Windows.Controls.GridView.GridViewCell)) as Telerik.Windows.Controls.GridView.GridViewCell;
						if (cell != null && !(cell.Column is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.DropDownColumn)
							&& !(cell.Column is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.PopupEditColumn))
						{
							((Telerik.Windows.Controls.GridView.GridViewDataControl)(control as Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid)).CommitEdit();
						}
						return;
					}
				}
				if (control is ComboBox)
				{
					ComboBox comboBox = control as ComboBox;
					// Return or Escape on an open combo box closes it through OnDropDownClosed and
					// returns without setting Handled.
					if (comboBox.IsDropDownOpen)
					{
						if (arg.Key == System.Windows.Input.Key.Return ||
							arg.Key == System.Windows.Input.Key.Escape)
						{
							comboBox.OnDropDownClosed(arg);
							return;
						}
					}
				}
				if (arg.Key == System.Windows.Input.Key.F1)
				{
					System.Drawing.Point point = new System.Drawing.Point((int)this.mouseDownPoint.X, (int)this.mouseDownPoint.Y);
					// Help goes to focusForm, not to the form that received the key.
					focusForm.OnHelpRequested(new HelpEventArgs(point));
					arg.Handled = true;
					return;
				}
				// focusForm.ProcessCmdKey gets the key before the control does; returning true
				// consumes it.
				if (focusForm.ProcessCmdKey(arg))
				{
					arg.Handled = true;
					return;
				}
				// Detect keypress event and deliver to parent form if it has
				// registered its interest.
				if (!(control is Form) && KeyPreview)
				{
					// With KeyPreview set, the parent form gets the key first. If it marks keyArgs
					// handled, the control never sees KeyDown or KeyPress.
					control.ParentForm.OnKeyDown(keyArgs);
					if (!isModifier)
						control.ParentForm.OnKeyPress(keyArgs);
				}
				if (!keyArgs.Handled)
				{
					control.OnKeyDown(keyArgs);
					if (!isModifier)
						control.OnKeyPress(keyArgs);
				}
				if (control is TreeView)
				{
					((TreeView)control).RaiseKeyPress(keyArgs);
				}
				else if (control is TabControl && (arg.Key == System.Windows.Input.Key.Left || arg.Key == System.Windows.Input.Key.Right))
				{
					TabControl tabCont = control as TabControl;
					if (arg.Key == System.Windows.Input.Key.Left)
					{
						// Arrow keys wrap around the pages. With 3 tabs, Left at index 0 gives 2,
						// and Right at index 2 gives (2 + 1) % 3 = 0.
						int value = (tabCont.SelectedIndex == 0 ? tabCont.Items.Count - 1 : tabCont.SelectedIndex - 1);
						tabCont.SelectedIndex = value;
						tabCont.OnSelectedIndexChanged(arg);
						arg.Handled = true;
						return;
					}
					else if (arg.Key == System.Windows.Input.Key.Right)
					{
						int value = (tabCont.SelectedIndex + 1) % tabCont.Items.Count;
						tabCont.SelectedIndex = value;
						tabCont.OnSelectedIndexChanged(arg);
						arg.Handled = true;
						return;
					}
				}
				else if (control is ComboBox)
				{
					(control as ComboBox).RaiseKeyDownEvent(arg);
				}
			}
			// Key events on the form itself with no associated control are
			// checked for menu shortcut keys.
			else if (arg.OriginalSource is StandardForm)
			{
				// Reached when a StandardForm gets a key but its form has no active control, so
				// only that form's menu gestures are tried.
				Form origSource = (arg.OriginalSource as StandardForm).Form;
				foreach (ImageMenuItem item in origSource.menuItems)
				{
					if (item.HandleKeyGesture(arg))
					{
						return;
					}
				}
			}
		}

		#endregion
	}
}
	#endregion
