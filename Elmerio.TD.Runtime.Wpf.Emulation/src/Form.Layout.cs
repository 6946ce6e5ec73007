/*
 * Builds and maintains the WPF layout of an emulated form, and keeps its entry in an MDI parent's
 * window menu. ConfigureFormLayout runs the other layout methods in a fixed order.
 * AnalyzeFormContents pulls the toolbar and main menu out of the form's original panel.
 * ConfigureFormMasterGrid then replaces Content with a master LayoutGrid, and
 * ConfigureFormChildGrid adds a child grid. ConfigureFormContentLayout wraps the panel in a
 * scroller, a DockingWindow or an MDI workspace, and a dock site may be added. The toolbar is
 * placed last, depending on the form kind. The steps share state through fields such as toolbar,
 * dockSite, workspace and simpleToolBar.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using System.Windows.Media;

using ActiproSoftware.Windows.Controls.Docking;
using Telerik.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public partial class Form : IDockingControl
    {
        /// <summary>
        /// Does nothing unless the form has an MDI parent that has a window menu. It reuses the
        /// menu entry whose RaiseWindowCommand targets this form, or appends a new numbered entry,
        /// and then checks it. It does not uncheck other entries; SelectParentWindowMenuItem does
        /// that.
        /// </summary>
        void AddToParentWindowMenu()
        {
            if (MdiParent != null && MdiParent.windowsMenu != null)
            {
                ImageMenuItem item = null;
                // Only MenuItem children are compared; any other element in the menu is skipped.
                foreach (UIElement i in MdiParent.windowsMenu.Items)
                {
                    if (i is System.Windows.Controls.MenuItem)
                    {
                        var menuItem = i as System.Windows.Controls.MenuItem;
                        if (menuItem.Command != null && menuItem.Command is RaiseWindowCommand
                            && (menuItem.Command as RaiseWindowCommand).Form == this)
                        {
                            item = menuItem as ImageMenuItem;
                            break;
                        }
                    }
                }
                if (item == null)
                {
                    // The number counts the entries added after the menu's initial items, plus
                    // one. For example, 5 items with an initial count of 3 give the number 3 and
                    // the text "_3 Title".
                    int number = MdiParent.windowsMenu.Items.Count - MdiParent.initialWindowsMenuItemCount + 1;
                    item = new ImageMenuItem()
                    {
                        Text = string.Format("_{0} {1}", number, Text),
                        Command = new RaiseWindowCommand(this),
                        IsWindowsMenuItem = true
                    };
                    // The leading underscore in Text makes the number the WPF access key for the
                    // entry.
                    item.ForceMnemonicToDisplay();
                    MdiParent.windowsMenu.Items.Add(item);
                }
                // Set for both a reused entry and a new one.
                item.IsChecked = true;
            }
        }

		/// <summary>
		/// A form with no containingForm ignores the call.
		/// </summary>
		public void AdjustWindowSize()
		{
			if ( containingForm != null )
			{
				containingForm.AdjustSizeToForm();
			}
		}

		/// <summary>
		/// Shuts the application down when it is set to close on the last window,
		/// StandardForm.openCount is exactly 1 and there is no startup page. Every exception is
		/// swallowed, so a call made when Application.Current is null does nothing.
		/// </summary>
		public static void CheckAllowNoForms()
		{
			try
			{
				if ( System.Windows.Application.Current.ShutdownMode == ShutdownMode.OnLastWindowClose &&
					StandardForm.openCount == 1 &&
					startupPage == null )
				{
                    Log("would shut down");
                    if (startupWindow != null)
                    {
                        // The startup window is closed first, then Shutdown is called.
                        startupWindow.Close();
                    }
                    System.Windows.Application.Current.Shutdown();
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Needs dockSite to be set. If the workspace content is not a StandardMdiHost, the as-cast
		/// passes null to MenuDecorator.
		/// </summary>
		internal MenuDecorator CreateMenuDecorator( System.Windows.FrameworkElement control )
		{
			return new MenuDecorator( ( dockSite.Workspace.Content as StandardMdiHost ), control );
		}

        /// <summary>
        /// Handles Alt+key mnemonics depth first and returns true at the first control that acts.
        /// Buttons are tried first. Radio buttons are looked up only when no button list exists for
        /// the key, so a key whose buttons are all hidden never reaches the radio buttons. After
        /// that the search recurses into MDI children and then into docked tool windows. With
        /// modifiers other than Alt alone no control acts, although the search still walks the
        /// children.
        /// </summary>
        bool HandleMnenonic(ModifierKeys mods, Key key)
        {
            List<Button> buttons;
            List<RadioButton> rbuttons;
            if (mods == ModifierKeys.Alt && mnemonicsToButtons.TryGetValue(key, out buttons))
            {
                foreach (var b in buttons)
                {
                    // Only the first button that is showing is clicked; hidden buttons that share
                    // the key are skipped.
                    if (Utils.IsShowing(b))
                    {
                        b.DoOnClick();
                        return true;
                    }
                }
            }
            else if (mods == ModifierKeys.Alt && mnemonicsToRadioButtons.TryGetValue(key, out rbuttons))
            {
                foreach (var b in rbuttons)
                {
                    if (Utils.IsShowing(b))
                    {
                        // Toggles the radio button and raises its checked-changed handler
                        // directly, as a click would.
                        b.IsChecked = !b.IsChecked;
                        b.OnCheckedChanged(new EventArgs());
                        return true;
                    }
                }
            }
            foreach (var f in mdiChildren)
            {
                if (f.HandleMnenonic(mods, key))
                {
                    return true;
                }
            }
            if (dockSite != null)
            {
                // foreach casts each ToolWindows entry to DockingForm, so every entry is expected
                // to be one. Tool windows whose Form is null are skipped.
                foreach (DockingForm fs in dockSite.ToolWindows)
                {
                    if (fs.Form != null && fs.Form.HandleMnenonic(mods, key))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Each of the three listed parent types delegates to containingForm.Rearrange; any other
        /// parent type leaves the form unchanged.
        /// </summary>
        public void Rearrange()
        {
            ParentFormType pType = GetParentFormType(this);
            if (pType == ParentFormType.StandardForm)
            {
                containingForm.Rearrange();
                return;
            }
            if (pType == ParentFormType.BrowserForm)
            {
                containingForm.Rearrange();
                return;
            }
            if (pType == ParentFormType.MdiChildForm)
            {
                containingForm.Rearrange();
                return;
            }
        }

		/// <summary>
		/// Removes only the first entry whose RaiseWindowCommand targets this form. The numbers of
		/// the remaining entries are not changed.
		/// </summary>
		void RemoveFromParentWindowMenu()
		{
			if ( MdiParent != null && MdiParent.windowsMenu != null )
			{
				foreach ( UIElement i in MdiParent.windowsMenu.Items )
				{
					if ( i is System.Windows.Controls.MenuItem )
					{
						var menuItem = i as System.Windows.Controls.MenuItem;
						if ( menuItem.Command != null && menuItem.Command is RaiseWindowCommand
							&& ( menuItem.Command as RaiseWindowCommand ).Form == this )
						{
							MdiParent.windowsMenu.Items.Remove( menuItem );
							// The break is required: if the loop went on enumerating Items after
							// Remove, the collection enumerator would throw
							// InvalidOperationException.
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// Checks this form's entry and unchecks every other RaiseWindowCommand entry, so only one
		/// window entry stays checked. Menu items without that command keep their state.
		/// </summary>
		void SelectParentWindowMenuItem()
		{
			if ( MdiParent != null && MdiParent.windowsMenu != null )
			{
				foreach ( UIElement i in MdiParent.windowsMenu.Items )
				{
					if ( i is System.Windows.Controls.MenuItem )
					{
						var menuItem = i as System.Windows.Controls.MenuItem;
						if ( menuItem.Command != null && menuItem.Command is RaiseWindowCommand )
						{
							menuItem.IsChecked = ( menuItem.Command as RaiseWindowCommand ).Form == this;
						}
					}
				}
			}
		}

        /// <summary>
        /// Reports whether the control consumes the Enter key itself. A RichTextBox always does,
        /// and a TextBox only when Multiline is set. An ExtendedDataGrid does only when the event
        /// source sits inside a grid cell whose column is a DropDownColumn or a PopupEditColumn.
        /// Every other control returns false.
        /// </summary>
        bool HandlesEnter(IControl control, object source)
        {
            if (control is RichTextBox)
            {
                return true;
            }
            else if (control is TextBox)
            {
                return (control as TextBox).Multiline;
            }
            else if (control is DataGrid.ExtendedDataGrid)
            {
                // The cell is looked up among the ancestors of the event source. If the source is
                // outside any cell, cell is null and the method returns false.
                var cell = GetAncestorOfType(source, typeof(Telerik.Windows.Controls.GridView.GridViewCell)) as Telerik.Windows.Controls.GridView.GridViewCell;
                return cell != null
                    && (cell.Column is DataGrid.DropDownColumn
                        || cell.Column is DataGrid.PopupEditColumn);
            }
            return false;
        }

        /// <summary>
        /// Refreshes the ribbon theme of every open form; forms without a ribbon are skipped.
        /// </summary>
        internal static void ThemeChanged()
        {
            foreach (var f in openForms)
            {
                if (f.ribbon != null)
                {
                    f.ribbon.RefreshTheme();
                }
            }
        }

		/// <summary>
		/// Resolves a form type by name, using the simple assembly name made into an identifier as
		/// the namespace. It tries the calling assembly first and then every assembly loaded in the
		/// AppDomain, and returns the first match that is a Form. It returns null when nothing
		/// matches. Any exception, such as a type without a usable constructor, is swallowed, and
		/// the form found so far is returned.
		/// </summary>
		internal static Form CreateFormInstance(string formName)
		{
            // GetCallingAssembly gives the assembly of the method that called CreateFormInstance,
            // not the assembly of this class.
            Assembly currentAssembly = Assembly.GetCallingAssembly();
            // FullName has the form "Name, Version=..., Culture=...", so the text before the first
            // comma is the simple name.
            string asmName = currentAssembly.FullName.Substring(0, currentAssembly.FullName.IndexOf(","));
            Form form = null;
		    string namespaceName = Utils.MakeValidIdentifier(asmName);
            try
            {
                // Assembly.CreateInstance returns null when the type is not found, which sends the
                // search on to the other loaded assemblies.
                form = currentAssembly.CreateInstance(namespaceName + "." + formName) as Form;
                if (form == null)
                {
                    // couldnt find it in the current assembly, but it might be the startup page, so look in other assemblies
                    // for one with that name
                    foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
                    {
                        asmName = a.FullName.Substring(0, a.FullName.IndexOf(","));
                        namespaceName = Utils.MakeValidIdentifier(asmName);
                        form = a.CreateInstance(namespaceName + "." + formName) as Form;
                        if (form != null)
                        {
                            break;
                        }
                    }
                }
            }
            catch
            {
            }
			return form;
		}

		protected override Size ArrangeOverride(Size arrangeBounds)
		{
			return base.ArrangeOverride(arrangeBounds);
		}

        /// <summary>
        /// Builds the layout and runs the Loaded logic with null arguments. If a form was active
        /// beforehand, it is made active again. If none was, whatever ActiveForm became during
        /// these calls is kept.
        /// </summary>
        public void ConfigureChildWindow()
        {
            Form saveForm = ActiveForm;
            ConfigureFormLayout();
            OnLoaded(null,null);
            if (saveForm != null)
            {
                ActiveForm = saveForm;
            }
        }

        /// <summary>
        /// Registers the toolbar in a lazily created set, so adding the same toolbar twice keeps
        /// one entry, and makes this form its owner. The dockLocation codes are: 0 floats the
        /// toolbar, 1 adds it to the left tray, 2 to the top tray, 4 to the right tray and 8 to the
        /// bottom tray. Codes 3, 5, 6 and 7, and any other value, register the toolbar without
        /// placing it.
        /// </summary>
        public void AddNamedToolbar(NamedToolBar toolbar, int dockLocation, int locX, int locY)
        {
            if (namedToolbars == null)
            {
                namedToolbars = new HashSet<NamedToolBar>();
            }
            namedToolbars.Add(toolbar);
            toolbar.Form = this;
            switch (dockLocation)
            {
                case 0:
                    // locX and locY are taken relative to the desktop element and converted to
                    // screen coordinates when a desktop exists. For example, (10, 20) becomes
                    // desktop.PointToScreen((10, 20)).
                    var pos = new Point(locX, locY);
                    if (desktop != null)
                    {
                        pos = desktop.PointToScreen(pos);
                    }
                    toolbar.Float(pos);
                    break;
                case 1:
                    LeftToolbarTray.Add(toolbar);
                    break;
                case 2:
                    TopToolbarTray.Add(toolbar);
                    break;
                case 3:
                case 5:
                case 6:
                case 7:
                    break;
                case 4:
                    RightToolbarTray.Add(toolbar);
                    break;
                case 8:
                    BottomToolbarTray.Add(toolbar);
                    break;
            }
        }

        /// <summary>
        /// Must run after AnalyzeFormContents, because it replaces Content, which
        /// AnalyzeFormContents reads as the original panel. An MDI container gets two rows: an auto
        /// row for the menu and a star row for the content. A dialog without accessories gets those
        /// two rows only when it has a toolbar, and no rows otherwise. Every other form gets a 4×3
        /// grid with rows for the menu, the top tray, the content and the bottom tray, and columns
        /// for the left tray, the content and the right tray.
        /// </summary>
        private void ConfigureFormMasterGrid(out LayoutGrid mainGrid)
        {
            mainGrid = new LayoutGrid();
            if (IsMdiContainer)
            {
                // this is outer grid, inner grids are LayoutGrids
                mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(1, GridUnitType.Star) });
                // In the MDI case the trays are only styled here and not added to mainGrid.
                // ConfigureFormLayout_NormalTopToolbar places them inside childGrid.
                // SetResourceReference keeps the brush in step with changes to the resource.
                TopToolbarTray.SetResourceReference(BackgroundProperty, "FormBackgroundBrush");
                BottomToolbarTray.SetResourceReference(BackgroundProperty, "FormBackgroundBrush");
                LeftToolbarTray.SetResourceReference(BackgroundProperty, "FormBackgroundBrush");
                RightToolbarTray.SetResourceReference(BackgroundProperty, "FormBackgroundBrush");
            }
            else if (IsDialog && !AccessoriesEnabled)
            {
                if (toolbar != null)
                {
                    mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                    mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(1, GridUnitType.Star) });
                }
            }
            else
            {
                mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(1, GridUnitType.Star) });
                mainGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                mainGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(0, GridUnitType.Auto) });
                mainGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(1, GridUnitType.Star) });
                mainGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(0, GridUnitType.Auto) });
                // The left and right trays share the content row. The top and bottom trays span
                // all three columns, above and below it.
                Grid.SetRow(LeftToolbarTray, 2);
                Grid.SetColumn(LeftToolbarTray, 0);
                Grid.SetRow(RightToolbarTray, 2);
                Grid.SetColumn(RightToolbarTray, 2);
                Grid.SetRow(TopToolbarTray, 1);
                Grid.SetColumn(TopToolbarTray, 0);
                Grid.SetColumnSpan(TopToolbarTray, 3);
                Grid.SetRow(BottomToolbarTray, 3);
                Grid.SetColumn(BottomToolbarTray, 0);
                Grid.SetColumnSpan(BottomToolbarTray, 3);
                mainGrid.Children.Add(TopToolbarTray);
                mainGrid.Children.Add(LeftToolbarTray);
                mainGrid.Children.Add(RightToolbarTray);
                mainGrid.Children.Add(BottomToolbarTray);
            }
            Content = mainGrid;
        }

        /// <summary>
        /// Dialogs get a null child grid; every other form gets one. An MDI container puts it in
        /// the star row 1 of its two-row master grid. Other forms put it in the centre cell, row 2
        /// and column 1, of the 4×3 grid.
        /// </summary>
        private void ConfigureFormChildGrid(LayoutGrid mainGrid, out LayoutGrid childGrid)
        {
            if (IsDialog)
            {
                // we are a dockable form, we dont need one
                childGrid = null;
            }
            else
            {
                childGrid = new LayoutGrid(Brushes.Purple);
                // this will either be added to the lower row of mainGrid or the center of it, depending
                // on if we are an MDI container
                if (IsMdiContainer)
                {
                    childGrid.SetValue(Grid.RowProperty, 1);
                }
                else
                {
                    childGrid.SetValue(Grid.RowProperty, 2);
                    childGrid.SetValue(Grid.ColumnProperty, 1);
                }
                mainGrid.Children.Add(childGrid);
            }
        }

        /// <summary>
        /// Check the various components of the UI, remove them from the panel, save the needed references
        /// </summary>
        /// <param name="menu"></param>
        /// <param name="panel"></param>
        /// <param name="children"></param>
        private void AnalyzeFormContents(out MainMenu menu, out Panel panel, out List<UIElement> children)
        {
            // Content must be a Panel at this point; a null panel would make the loop below throw.
            panel = Content as Panel;
            formCanvas = panel;
            children = new List<UIElement>();
            menu = null;
            // If several toolbars that are not docked left are present, the last one wins, and the
            // same holds for menus. Toolbars docked left stay among the ordinary children.
            foreach (UIElement element in panel.Children)
            {
                if (element is ToolBar && (element as ToolBar).Dock != DockStyle.Left)
                {
                    toolbar = element as ToolBar;
                }
                else if (element is MainMenu)
                {
                    menu = element as MainMenu;
                }
                else
                {
                    children.Add(element);
                }
            }
            // The toolbar and menu are removed only after the loop, because removing from
            // panel.Children while enumerating it would throw. A form with accessories disabled
            // drops its toolbar completely.
            if (toolbar != null)
            {
                panel.Children.Remove(toolbar);
                if (!AccessoriesEnabled)
                {
                    toolbar = null;
                }
            }
            // An MDI container without its own menu gets a hidden empty MainMenu, and
            // hasRealMenubar records which case applies. A non-MDI form without a menu keeps menu
            // null.
            if (menu != null)
            {
                panel.Children.Remove(menu);
                hasRealMenubar = true;
            }
            else if (IsMdiContainer)
            {
                menu = new MainMenu();
                hasRealMenubar = false;
                menu.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Applies ToolBarSize only when it is set, that is, neither int.MinValue nor 0. A top or
        /// bottom toolbar's height is raised to at least 35, and any other toolbar's width to at
        /// least 20. For example, a ToolBarSize of 20 at the top gives a height of 35, and 12 on
        /// the left gives a width of 20.
        /// </summary>
        private void ConfigureFormToolbarLayout(Panel standardLayout)
        {
            if (toolbar != null && ToolBarSize != int.MinValue && ToolBarSize != 0)
            {
                if (ToolBarPosition == ToolBarPosition.Top || ToolBarPosition == ToolBarPosition.Bottom)
                {
                    toolbar.Height = Math.Max(ToolBarSize, 35);
                }
                else
                {
                    toolbar.Width = Math.Max(ToolBarSize, 20);
                }
            }
        }

        /// <summary>
        /// The menu takes row 0 and spans every column the master grid has: three in the 4×3 case,
        /// and none set for the MDI and dialog grids, which have no column definitions.
        /// </summary>
        private void ConfigureFormMenuLayout(LayoutGrid mainGrid, Panel standardLayout, MainMenu menu)
        {
            // set up menubar, it will always be visible regardless of containercase
            if (menu != null)
            {
                Grid.SetRow(menu, 0);
                if (mainGrid.ColumnDefinitions.Count > 0)
                {
                    Grid.SetColumn(menu, 0);
                    menu.SetValue(Grid.ColumnSpanProperty, mainGrid.ColumnDefinitions.Count);
                }
                mainGrid.Children.Add(menu);
            }
        }

        /// <summary>
        /// configure toolbar and children, depending on form type
        /// </summary>
        /// <param name="content"></param>
        /// <param name="standardLayout"></param>
        /// <param name="childGrid"></param>
        /// <param name="children"></param>
        private void ConfigureFormContentLayout(out FrameworkElement content, Panel standardLayout, LayoutGrid childGrid, List<UIElement> children)
        {
            Size contentSize;

            if (IsMdiContainer)
            {
                Log("ConfigureToolBar case 1");
                // MDIContainer, embed a StandardMdiHost inside a Workspace
                var host = new MyMdiHost();
                workspace = new Workspace();
                workspace.Background = Background;
                workspace.Content = host;
                host.IsAutoCascadeEnabled = false;
                host.AreMaximizedWindowFramesVisible = false;
                host.IsScrollingEnabled = true;
                // event handler used to keep current document's window's menu selected
                host.PrimaryWindowChanged += host_PrimaryWindowChanged;
                content = workspace;
            }
            else if (IsDialog || ! AllowChildDocking)
            {
                // not an MDIContainer, and just set up the standardLayout and we are done
                if (autoScroll || ((verticalScroll && resizable) || (horizontalScroll && resizable)))
                {
                    contentSize = ContentSize;
                    // Explicit vertical and horizontal scrolling need the form to be resizable and
                    // not a dialog. A dialog's scroller therefore receives only the autoScroll
                    // setting.
                    scroller = new MyScroller(autoScroll, verticalScroll && resizable && !IsDialog, horizontalScroll && resizable && !IsDialog);
                    scroller.Content = standardLayout;
                    scroller.ContentHeight = contentSize.Height;
                    scroller.ContentWidth = contentSize.Width;
                    // The minimum size follows the content size, but falls back to 50 when that
                    // size is NaN or the form is not resizable. For example, a content size of 400
                    // × NaN on a resizable form gives MinWidth 400 and MinHeight 50.
                    standardLayout.MinWidth = double.IsNaN(contentSize.Width) || !resizable ? 50 : contentSize.Width;
                    standardLayout.MinHeight = double.IsNaN(contentSize.Height) || !resizable ? 50 : contentSize.Height;
                    content = scroller;
                }
                else
                {
                    content = standardLayout;
                }
            }
            else
            {
                // not an MDIContainer or fixed size Form, set up standardLayout + room for docking
                var dockingWindow = new DockingWindow() { HasTitleBar = false };
                if (autoScroll || ((verticalScroll && resizable) || (horizontalScroll && resizable)))
                {
                    contentSize = ContentSize;
                    scroller = new MyScroller(autoScroll, verticalScroll && resizable && !IsDialog, horizontalScroll && resizable && !IsDialog);
                    scroller.Content = standardLayout;
                    scroller.ContentHeight = contentSize.Height;
                    scroller.ContentWidth = contentSize.Width;
                    dockingWindow.Content = scroller;
                    standardLayout.MinWidth = double.IsNaN(contentSize.Width) || !resizable ? 50 : contentSize.Width;
                    standardLayout.MinHeight = double.IsNaN(contentSize.Height) || !resizable ? 50 : contentSize.Height;
                }
                else
                {
                    dockingWindow.Content = standardLayout;
                }
                // With a left or right toolbar, the docking window's StandardMdiWidth follows the
                // form width; otherwise its StandardMdiHeight follows the form height.
                if (this.ToolBarPosition == ToolBarPosition.Left || this.ToolBarPosition == ToolBarPosition.Right)
                {
                    dockingWindow.StandardMdiWidth = this.Width;
                }
                else
                {
                    dockingWindow.StandardMdiHeight = this.Height;
                }
                content = dockingWindow;
            }
        }

        /// <summary>
        /// A dock site is created only for non-dialogs that allow child docking or are MDI
        /// containers. childGrid is never null here, because ConfigureFormChildGrid creates one for
        /// every non-dialog. When a startup page exists, it hosts the floating windows and its
        /// layout updates are watched.
        /// </summary>
        private void ConfigureFormDocksite(LayoutGrid childGrid)
        {
            if (!IsDialog)
            {
                // to accept MDI children and dockable windows
                if (AllowChildDocking || IsMdiContainer)
                {
                    dockSite = new MyDockSite();
                    if (startupPage != null)
                    {
                        dockSite.HostedRaftingWindowContainer = startupPage;
                        startupPage.LayoutUpdated += startupPageLayoutHandler;
                    }
                    childGrid.Add(dockSite, true);
                }
            }
        }

        /// <summary>
        /// Runs only once per form. The flag is set before any work is done, so repeated or
        /// re-entrant calls return at once even if an earlier run failed. The helper methods run in
        /// order: analyze, build the master grid, build the child grid, size the toolbar, place the
        /// menu, build the content, add the dock site. The toolbar is placed last, and
        /// OnSizeChanged reapplies sizing.
        /// </summary>
        private void ConfigureFormLayout()
        {
            if (toolbarConfigured)
            {
                return;
            }
            toolbarConfigured = true;
            // Forcing AutoScroll here sends these forms into the scroller branch of
            // ConfigureFormContentLayout.
            if (!IsDialog && !IsTopLevelGrid && !IsEmbedded)
            {
                AutoScroll = true;
            }
            if (DisplayStyle == DisplayStyle.Standard && Background == null)
            {
                Background = Brushes.White;
            }
            // master grid
            LayoutGrid mainGrid;
            MainMenu menu;
            FrameworkElement content;
            Panel standardLayout;
            List<UIElement> children;
            bool toolbarInStandardLayout;

            AnalyzeFormContents(out menu, out standardLayout, out children);
            ConfigureFormMasterGrid(out mainGrid);
            LayoutGrid childGrid;
            ConfigureFormChildGrid(mainGrid, out childGrid);
            ConfigureFormToolbarLayout(standardLayout);
            // Computed after the toolbar has been sized. A resizable toolbar on a non-dialog is
            // kept off the normal top-toolbar path.
            toolbarInStandardLayout = toolbar != null && toolbar.Resizable && !IsDialog;
            ConfigureFormMenuLayout(mainGrid, standardLayout, menu);
            Log("ConfigureToolBar");
            ConfigureFormContentLayout(out content, standardLayout, childGrid, children);
            ConfigureFormDocksite(childGrid);
            if ((toolbar != null) && (!ToolBarVisible))
            {
                toolbar.Visibility = Visibility.Collapsed;
            }
            // Without a toolbar, a dialog without accessories makes the content its whole Content,
            // so mainGrid is discarded along with any menu placed in it.
            if (toolbar == null)
            {
                if (IsDialog && !AccessoriesEnabled)
                {
                    Content = content;
                }
                else
                {
                    // Without a dock site, the content takes the centre cell itself, replacing
                    // childGrid there.
                    if(dockSite == null)
                    {
                        Grid.SetRow(content, 2);
                        Grid.SetColumn(content, 1);
                        mainGrid.Children.Remove(childGrid);
                        mainGrid.Children.Add(content);
                    }
                    else
                    {
                        ConfigureFormLayout_NoToolbar(content);
                    }
                }
            }
            else
            {
                // A dialog with accessories uses the 4×3 grid: the toolbar goes in row 0 across
                // three columns and the content in the centre. Without accessories it uses the two
                // rows created for it, the auto row 0 for the toolbar and the star row 1 for the
                // content.
                if (IsDialog)
                {
                    simpleToolBar = toolbar;
                    toolbar.ClipToBounds = true;
                    if (AccessoriesEnabled)
                    {
                        Grid.SetRow(toolbar, 0);
                        Grid.SetColumn(toolbar, 0);
                        Grid.SetColumnSpan(toolbar, 3);
                        Grid.SetRow(content, 2);
                        Grid.SetColumn(content, 1);
                    }
                    else
                    {
                        Grid.SetRow(toolbar, 0);
                        Grid.SetRow(content, 1);
                    }
                    mainGrid.Children.Add(toolbar);
                    mainGrid.Children.Add(content);
                }
                else if (!toolbar.DockingToolbar && !toolbarInStandardLayout && ToolBarPosition == ToolBarPosition.Top)
                {
                    // The helper puts the content into the dock site, through a workspace when
                    // needed. For MDI containers it also builds the toolbar rows inside childGrid.
                    ConfigureFormLayout_NormalTopToolbar(childGrid, content);

                    if (dockSite == null)
                    {
                        Grid.SetRow(content, 2);
                        Grid.SetColumn(content, 1);
                        mainGrid.Children.Remove(childGrid);
                        mainGrid.Children.Add(content);
                    }

                    // An MDI container always has a menu here, because AnalyzeFormContents creates
                    // a hidden one. So only a non-MDI form without a menu puts the toolbar in row
                    // 0. With a menu, a non-MDI form inserts the toolbar at child index 1.
                    if (menu == null)
                    {
                        Grid.SetRow(toolbar, 0);
                        Grid.SetColumn(toolbar, 0);
                        Grid.SetColumnSpan(toolbar, 3);
                        mainGrid.Children.Add(toolbar);
                    }
                    else if (!IsMdiContainer)
                    {
                        Grid.SetColumnSpan(toolbar, mainGrid.ColumnDefinitions.Count);
                        mainGrid.Insert(1, toolbar, false);
                    }
                }
                else if (IsMdiContainer)
                {
                    mainGrid.Children.Remove(childGrid);
                    ConfigureFormLayout_MDIStandard(childGrid, content);
                    Grid.SetRow(toolBarDockSite, 1);
                    mainGrid.Children.Add(toolBarDockSite);
                }
                else
                {
                    ConfigureFormLayout_MiscToolbar(childGrid, standardLayout, content);
                }
            }
            OnSizeChanged(null, null);
        }

        /// <summary>
        /// If no workspace exists yet, the content is wrapped in a new Workspace whose Background
        /// is bound to this form's Background. An MDI container already stored its workspace, which
        /// is also its content, so that workspace goes straight into the dock site.
        /// </summary>
        private void ConfigureFormLayout_NoToolbar(FrameworkElement content)
        {
            if (dockSite != null)
            {
                if (workspace == null)
                {
                    var bind = new System.Windows.Data.Binding("Background");
                    workspace = new Workspace();
                    workspace.Content = content;
                    dockSite.Content = workspace;
                    bind.Source = this;
                    workspace.SetBinding(Control.BackgroundProperty, bind);
                }
                else
                {
                    dockSite.Content = content;
                }
            }
        }

        private void ConfigureFormLayout_NormalTopToolbar(LayoutGrid childGrid, FrameworkElement content)
        {
            // A workspace exists only for MDI containers, or once one has been created next to a
            // dock site, so dockSite is set in this branch.
            if (workspace != null)
            {
                dockSite.Content = content;
            }
            else if (dockSite != null)
            {
                var bind = new System.Windows.Data.Binding("Background");
                workspace = new Workspace();
                workspace.Content = content;
                dockSite.Content = workspace;
                bind.Source = this;
                workspace.SetBinding(Control.BackgroundProperty, bind);
            }
            // For an MDI container, the dock site moves into a 4×3 layout inside childGrid. The
            // toolbar takes row 0 with zero margin and the top tray row 1. The left and right
            // trays flank the dock site in row 2, and the bottom tray takes row 3.
            if (IsMdiContainer)
            {
                childGrid.Remove(dockSite);
                childGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                childGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                childGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(1, GridUnitType.Star) });
                childGrid.RowDefinitions.Add(new RowDefinition() { Height = new GridLength(0, GridUnitType.Auto) });
                childGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(0, GridUnitType.Auto) });
                childGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(1, GridUnitType.Star) });
                childGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(0, GridUnitType.Auto) });
                Grid.SetRow(toolbar, 0);
                Grid.SetColumn(toolbar, 0);
                Grid.SetColumnSpan(toolbar, 3);
                Grid.SetRow(TopToolbarTray, 1);
                Grid.SetColumn(TopToolbarTray, 0);
                Grid.SetColumnSpan(TopToolbarTray, 3);
                Grid.SetRow(BottomToolbarTray, 3);
                Grid.SetColumn(BottomToolbarTray, 0);
                Grid.SetColumnSpan(BottomToolbarTray, 3);
                Grid.SetRow(LeftToolbarTray, 2);
                Grid.SetColumn(LeftToolbarTray, 0);
                Grid.SetRow(RightToolbarTray, 2);
                Grid.SetColumn(RightToolbarTray, 2);
                Grid.SetRow(dockSite, 2);
                Grid.SetColumn(dockSite, 1);
                toolbar.Margin = new Thickness(0);
                childGrid.Children.Add(toolbar);
                childGrid.Children.Add(TopToolbarTray);
                childGrid.Children.Add(BottomToolbarTray);
                childGrid.Children.Add(LeftToolbarTray);
                childGrid.Children.Add(RightToolbarTray);
                childGrid.Children.Add(dockSite);
            }
            // For every form on this path, the toolbar becomes simpleToolBar and is clipped to its
            // bounds.
            simpleToolBar = toolbar;
            simpleToolBar.ClipToBounds = true;
        }

        /// <summary>
        /// Puts the toolbar and the content side by side in a split container inside the dock site.
        /// A left or right toolbar gives a horizontal split and a NaN height, so it stretches. Any
        /// other position gives a vertical split and a NaN width. A Top or Bottom direction puts
        /// the toolbar pane before the content; other directions put it after. The pane is then
        /// docked in that direction.
        /// </summary>
        private void ConfigureFormLayout_MDILeftRightSizableToolbar(FrameworkElement content)
        {
            var cnt = new MySplitContainer();
            var dir = ToolBarDirection;
            Orientation o;
            switch (this.ToolBarPosition)
            {
                case ToolBarPosition.Left:
                case ToolBarPosition.Right:
                    o = Orientation.Horizontal;
                    toolbar.Height = double.NaN;
                    break;
                default:
                    o = Orientation.Vertical;
                    toolbar.Width = double.NaN;
                    break;
            }
            dockSite.DefaultControlSize = toolbar.Size;
            var dfm = CreateDockingForm(toolbar);
            dfm.HasTitleBar = false;
            if (ToolBarPosition == ToolBarPosition.Top)
            {
                // Only a top toolbar passes its height to the pane, because the height keeps its
                // value on this path while the width was cleared.
                dfm.StandardMdiHeight = toolbar.Height;
            }
            dockSite.Content = cnt;
            cnt.Orientation = o;
            if (dir == Direction.Top || dir == Direction.Bottom)
            {
                cnt.Children.Add(dfm);
                cnt.Children.Add(content);
            }
            else
            {
                cnt.Children.Add(content);
                cnt.Children.Add(dfm);
            }
            dfm.Dock(dockSite, dir);
        }

        /// <summary>
        /// Moves the dock site out of childGrid and wraps it, together with this form, in a
        /// ToolBarDockSite. The caller has already removed childGrid from mainGrid and places
        /// toolBarDockSite in row 1.
        /// </summary>
        private void ConfigureFormLayout_MDIStandard(LayoutGrid childGrid, FrameworkElement content)
        {
            childGrid.Children.Remove(dockSite);
            toolBarDockSite = new ToolBarDockSite(this, dockSite);
            dockSite.Content = content;
            toolbar.ClipToBounds = true;
        }
    }
}
