/*
 * Hosts a form in one of several containers (a standard window, a window on a browser desktop, an
 * MDI child, or a docking tool window) and moves it between them as its docking style changes.
 * Open picks and builds the container once and records it in containingForm. ConfigureDocking
 * later detaches the form and re-hosts it in the owner's dock site, and the clear methods undo
 * that hosting. Menus are merged by item text from a child form into its MDI parent, which keeps a
 * window list in its Windows menu. Static state is shared by every form: the browser desktop, the
 * stack of modal windows, the open-form list and the focused form.
 */
using System;
using System.Reflection;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Collections;
using System.Diagnostics;
using System.Windows.Data;
using Elmerio.TD.Runtime.Wpf.Emulation.DataGrid;
using System.Windows.Media.Animation;
using ActiproSoftware.Windows.Controls.Docking;
namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public partial class Form : UserControl, IControl, IInputElement, IDockingControl, INativeControl
    {
        /// <summary>
        /// Wraps the form content in a toolbar dock site and adds that site to childGrid as its
        /// star-sized child. With no dock site and content being the bare panel, the panel moves
        /// into a scroller whose minimum size comes from ContentSize, and 50 stands in for a NaN
        /// side. For example, ContentSize (NaN, 300) gives MinWidth 50 and MinHeight 300.
        /// </summary>
        private void ConfigureFormLayout_MiscToolbar(LayoutGrid childGrid, System.Windows.Controls.Panel panel, FrameworkElement content)
        {
            if (dockSite == null)
            {
                if (content == panel)
                {
                    Size size = ContentSize;
                    scroller = new MyScroller(autoScroll, verticalScroll, horizontalScroll);
                    content = scroller;
                    scroller.Content = panel;
                    panel.MinWidth = (double.IsNaN(size.Width) ? 50.0 : size.Width);
                    panel.MinHeight = (double.IsNaN(size.Height) ? 50.0 : size.Height);
                }
                // The toolbar site wraps the content directly, which is the scroller when the
                // branch above replaced it.
                toolBarDockSite = new ToolBarDockSite(this, content);
            }
            else
            {
                // The dock site is removed from the grid before it is wrapped. The toolbar site
                // then takes its place, and the last line adds it back as the grid's filling child.
                childGrid.Remove(dockSite);
                // With a dock site, the scroller goes inside the docking window instead of
                // replacing it, so the docking window stays the content placed in the workspace.
                if (content is DockingWindow && (content as DockingWindow).Content == panel)
                {
                    DockingWindow dockingWindow = content as DockingWindow;
                    Size contentSize = ContentSize;
                    scroller = new MyScroller(autoScroll, verticalScroll, horizontalScroll);
                    dockingWindow.Content = scroller;
                    scroller.Content = panel;
                    panel.MinWidth = (double.IsNaN(contentSize.Width) ? 50.0 : contentSize.Width);
                    panel.MinHeight = (double.IsNaN(contentSize.Height) ? 50.0 : contentSize.Height);
                }
                // The workspace becomes the dock site's centre and holds the content, while the
                // dock site itself goes inside the toolbar site.
                Workspace workspace = new Workspace();
                workspace.Content = content;
                toolBarDockSite = new ToolBarDockSite(this, dockSite);
                dockSite.Content = workspace;
                // Kept in a field because a child form docked with Fill is placed straight into
                // this workspace by ConfigureDocking.
                this.workspace = workspace;
                // The binding makes the workspace background follow the form's Background whenever
                // it changes.
                Binding binding = new Binding("Background");
                binding.Source = this;
                workspace.SetBinding(Control.BackgroundProperty, binding);
            }
            childGrid.Add(toolBarDockSite, isStar: true);
        }

        /// <summary>
        /// Detaches the form from whatever holds it. Standard, browser and MDI child containers are
        /// closed first, and docking containers are left to ClearToolWindow. Parent is read before
        /// that close, and it is only cleared when it is an element other than the container
        /// itself.
        /// </summary>
        private void ClearParent()
        {
            object parent = Parent;
            ParentFormType formType = GetParentFormType(this);
            if (formType == ParentFormType.StandardForm || formType == ParentFormType.BrowserForm || formType == ParentFormType.MdiChildForm)
            {
                containingForm.Close();
            }
            if (parent != null && parent != containingForm)
            {
                // A ContentControl parent gets its content emptied, and nothing more is needed.
                if (parent is ContentControl)
                {
                    (parent as ContentControl).Content = null;
                    return;
                }
                // Parents that are neither content controls nor panels keep the form.
                if (parent is System.Windows.Controls.Panel)
                {
                    (parent as System.Windows.Controls.Panel).Children.Remove(this);
                }
            }
        }

        /// <summary>
        /// Takes a docking form out of the owner's dock site before the usual detaching.
        /// containingForm is nulled first, so ClearParent does not treat the old tool window as the
        /// container.
        /// </summary>
        private void ClearToolWindow()
        {
            if (GetParentFormType(this) == ParentFormType.DockingForm)
            {
                // configuringDocking is true only while the tool window is closed and removed, and
                // it is reset right after.
                configuringDocking = true;
                containingForm.Close();
                owner.dockSite.ToolWindows.Remove((containingForm as DockingForm));
                configuringDocking = false;
                containingForm = null;
            }
            ClearParent();
        }

        /// <summary>
        /// Applies dockStyle relative to the owner form, opening the form first (with floating
        /// disabled) if it is not open yet. A shown Fill form becomes the owner's workspace
        /// content. Every other style goes to a tool window in the owner's dock site, or moves,
        /// floats, reopens or closes an existing one.
        /// </summary>
        private void ConfigureDocking()
        {
            Form form = Owner;
            if (!IsOpen)
            {
                Open(dialog: false, canFloat: false);
            }
            // Fill only takes this path when there is an owner and the form is shown. Otherwise it
            // falls through to the mapping below, where its direction becomes Top.
            if (form != null && isShown && dockStyle == DockStyle.Fill)
            {
                ClearParent();
                form.workspace.Content = this;
                AutoScroll = false;
                return;
            }
            // Bottom, Left and Right map directly, and Top, None and Fill all map to Top.
            Direction direction;
            switch (dockStyle)
            {
                case DockStyle.Bottom:
                    direction = Direction.Bottom;
                    break;
                case DockStyle.Left:
                    direction = Direction.Left;
                    break;
                case DockStyle.Right:
                    direction = Direction.Right;
                    break;
                default:
                    direction = Direction.Top;
                    break;
            }
            // Every path below ends by setting the flag back to false.
            configuringDocking = true;
            // Docks when there is an owner, the form is shown, the style is not None, and there is
            // either no container yet or a docking container that is not currently docked.
            if (form != null && (containingForm == null || (containingForm.FormType == ParentFormType.DockingForm && (containingForm as DockingForm).State != DockingWindowState.Docked)) && dockStyle != DockStyle.None && isShown)
            {
                // A container of any other kind is discarded: the form is detached, laid out again
                // and wrapped in a new docking form.
                if (containingForm == null || (containingForm != null && containingForm.FormType != ParentFormType.DockingForm))
                {
                    ClearParent();
                    ConfigureFormLayout();
                    containingForm = CreateDockingForm(this);
                }
                // An explicit size is carried over as the docked size only when both sides are
                // set. With either side NaN, the tool window keeps its earlier stored size.
                if (!double.IsNaN(Width) && !double.IsNaN(Height))
                {
                    (containingForm as DockingForm).StandardMdiWidth = Width;
                    (containingForm as DockingForm).StandardMdiHeight = Height;
                }
                containingForm.Title = Text;
                form.ConfigureDocking(containingForm as DockingForm, direction);
                // After docking the size is cleared to NaN, so the pane decides the form's size.
                Width = double.NaN;
                Height = double.NaN;
                AutoScroll = false;
            }
            else if (containingForm != null && containingForm.FormType == ParentFormType.DockingForm)
            {
                // Within an existing docking container, None with a docked, shown form floats it.
                if (form != null && dockStyle == DockStyle.None && (containingForm as DockingForm).State == DockingWindowState.Docked && isShown)
                {
                    (containingForm as DockingForm).Float();
                }
                else if (form != null && !isShown)
                {
                    // A form that is no longer shown has its tool window closed but left in the
                    // dock site.
                    containingForm.Close();
                }
                else if (form != null && isShown && !(containingForm as DockingForm).IsOpen)
                {
                    // A closed tool window may already have been removed from the dock site, so it
                    // is added back before it is opened.
                    if (!form.dockSite.ToolWindows.Contains(containingForm as DockingForm))
                    {
                        form.dockSite.AddWindow(containingForm as DockingForm);
                    }
                    (containingForm as DockingForm).Open();
                }
                else if ((containingForm as DockingForm).State == DockingWindowState.Docked && isShown && direction != (containingForm as DockingForm).GetDirectionRelativeToWorkspace())
                {
                    // Docked on a different side than dockStyle now asks: the size is cleared and
                    // the window is docked against the dock site in the new direction.
                    Width = double.NaN;
                    Height = double.NaN;
                    (containingForm as DockingForm).Dock(form.dockSite, direction);
                }
            }
            configuringDocking = false;
        }


        /// <summary>
        /// Docks toolWindow in this form's dock site and does nothing when there is none. If
        /// another tool window already sits on that side of the workspace, the new one docks
        /// against it on the opposite side. For example, docking Left next to an existing left
        /// window places it Right of that window, between it and the workspace.
        /// </summary>
        private void ConfigureDocking(DockingForm toolWindow, Direction direction)
        {
            if (dockSite == null)
            {
                return;
            }
            IDockTarget dockTarget = dockSite;
            // The docked size comes from the StandardMdi dimensions, which ConfigureDocking fills
            // from the form's explicit Width and Height.
            Size size = new Size(toolWindow.StandardMdiWidth, toolWindow.StandardMdiHeight);
            if (!dockSite.ToolWindows.Contains(toolWindow))
            {
                dockSite.AddWindow(toolWindow);
            }
            // Only the first window found on that side is used as the target.
            foreach (ToolWindow otherWindow in dockSite.ToolWindows)
            {
                if (otherWindow != toolWindow && otherWindow.GetDirectionRelativeToWorkspace() == direction)
                {
                    dockTarget = otherWindow;
                    switch (direction)
                    {
                        case Direction.Bottom:
                            direction = Direction.Top;
                            break;
                        case Direction.Top:
                            direction = Direction.Bottom;
                            break;
                        case Direction.Left:
                            direction = Direction.Right;
                            break;
                        case Direction.Right:
                            direction = Direction.Left;
                            break;
                    }
                    break;
                }
            }
            // The size is registered for the Docked state before Dock runs, so the window opens at
            // that size.
            DockSite.SetControlSizeForState(toolWindow, size, DockingWindowState.Docked);
            toolWindow.Dock(dockTarget, direction);
        }

        /// <summary>
        /// Builds a docking tool window around content. Rafting follows the toolbar, and is allowed
        /// when there is no toolbar.
        /// </summary>
        private DockingForm CreateDockingForm(object content)
        {
            DockingForm dockingForm = new DockingForm
            {
                Content = content,
                CanRaft = (toolbar == null || toolbar.CanRaft)
            };
            // Without its own Background, the window references the "FormBackgroundBrush" resource
            // and tracks later changes to it. Otherwise the current brush is copied once.
            if (Background == null)
            {
                dockingForm.SetResourceReference(Control.BackgroundProperty, "FormBackgroundBrush");
            }
            else
            {
                dockingForm.Background = Background;
            }
            // Only Form content is registered as the window's form and sets the docking
            // orientation. Open passes a layout grid here and relies on Initialize instead.
            if (content is Form)
            {
                (dockingForm as IFormContainer).FormContent = (content as Form);
                dockingForm.SetDockingOrientation();
            }
            return dockingForm;
        }

        /// <summary>
        /// Puts this child's ribbon or menu into the MDI parent, depending on
        /// Application.MenuBarAsRibbonBar, then adds the form to the parent's window menu even when
        /// there is no MDI parent.
        /// </summary>
        private void ConfigureMdiParentMenu()
        {
            Form mdiParent = MdiParent;
            if (mdiParent != null)
            {
                if (Application.MenuBarAsRibbonBar)
                {
                    mdiParent.ReplaceRibbonItems(this);
                }
                else
                {
                    mdiParent.ReplaceMenuItems(this);
                }
            }
            AddToParentWindowMenu();
        }
        /// <summary>
        /// Focuses element only when its form is the current focusForm and the element lies inside
        /// an IControl. That control becomes the form's active control and its status text is shown
        /// before the focus call. forcingFocus is true only during that call.
        /// </summary>
        internal static void DoForceFocus(FrameworkElement element)
        {
            IControl ancestorOfType = GetAncestorOfType(element, typeof(IControl)) as IControl;
            Form form = FindForm(element);
            if (form == focusForm && ancestorOfType != null)
            {
                focusForm.activeControl = ancestorOfType;
                focusForm.MarkControlActivated();
                forcingFocus = true;
                element.Focus();
                forcingFocus = false;
            }
        }
        /// <summary>
        /// Dispatches focus: the listed control types use their own focus methods, and every other
        /// control uses plain Focus.
        /// </summary>
        internal void DoFocus(Elmerio.TD.Runtime.Wpf.Emulation.IControl control)
        {
            if (control is TextBox)
            {
                ((TextBox)control).DoFocus();
            }
            else if (control is RichTextBox)
            {
                ((RichTextBox)control).DoSetFocus();
            }
            else if (control is TreeView)
            {
                ((TreeView)control).DoSetFocus();
            }
            else if (control is TabPage)
            {
                ((TabPage)control).DoFocus();
            }
            else if (control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid)
            {
                ((Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid)control).FocusInternal();
            }                        
            else
            {
                control.Focus();
            }
        }
        /// <summary>
        /// Estimates the outer window size from the larger of the initial and content sizes plus
        /// frame allowances: 38 in height, and 8 in width for a docking form or 20 otherwise. Menu
        /// or ribbon height and a visible status bar are added. For example, initial height 300,
        /// content 250, a 22 high menu and a 25 high status bar give 300 + 38 + 22 + 25 = 385.
        /// </summary>
        internal Size GetInitialWindowSize(object window)
        {
            Size contentSize = ContentSize;
            double windowHeight= Math.Max(InitialHeight, contentSize.Height)  + 38.0;
            double windowWidth;
            if (window is DockingForm)                       
            {
                windowWidth = Math.Max(InitialWidth, contentSize.Width) + 8.0; 
            }
            else
            {
                windowWidth = Math.Max(InitialWidth, contentSize.Width) + 20.0;
            }

            // In ribbon mode the two additions together come to exactly 100, whatever the menu's
            // height.
            if(Menu != null && Menu is MainMenu)
            {
                MainMenu m = menu;
                windowHeight += m.Height;
                if (Application.MenuBarAsRibbonBar)
                    windowHeight += (100-m.Height);
            }
            else if(ribbon!=null)
            {
                windowHeight += ribbon.Height;
            }

            if (statusBar.Visibility == Visibility.Visible)
            {
                windowHeight += statusBar.Height;
            }

            return new Size(windowWidth, windowHeight);
        }
        /// <summary>
        /// Returns the first direct child ImageMenuItem whose Text equals text, or null. Nested
        /// items are not searched.
        /// </summary>
        private ImageMenuItem FindMenuItem(System.Windows.Controls.ItemsControl control, object text)
        {
            foreach (UIElement item in control.Items)
            {
                if (item is ImageMenuItem)
                {
                    ImageMenuItem imageMenuItem = (ImageMenuItem)(item);
                    if (text.Equals(imageMenuItem.Text))
                    {
                        return imageMenuItem;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Walks an element tree through panels, a MainMenu and menu items, and skips any other
        /// element type along with its children. The MainMenu found last becomes menu. Items with a
        /// shortcut are collected in menuItems, and each item visited gets this form as ParentForm
        /// after its children.
        /// </summary>
        private void FindMenuItems(UIElement element)
        {
            if (element is System.Windows.Controls.Panel)
            {
                System.Windows.Controls.Panel panel = (System.Windows.Controls.Panel)element;
                foreach (UIElement child in panel.Children)
                {
                    FindMenuItems(child);
                }
            }
            else if (element is MainMenu)
            {
                menu = (MainMenu)element;
                ImageMenuItem.FixLayouts(menu);
                foreach (UIElement item in menu.Items)
                {
                    FindMenuItems(item);
                    if (item is ImageMenuItem)
                    {
                        (item as ImageMenuItem).ForceMnemonicToDisplay();
                    }
                }
            }
            else if (element is ImageMenuItem)
            {
                ImageMenuItem imageMenuItem = (ImageMenuItem)element;
                if (!string.IsNullOrEmpty(imageMenuItem.Shortcut))
                {
                    menuItems.Add(imageMenuItem);
                }
                foreach (UIElement item in imageMenuItem.Items)
                {
                    FindMenuItems(item);
                }
                imageMenuItem.ParentForm = this;
            }
        }

        /// <summary>
        /// Removes a browser-hosted window from the shared browser desktop.
        /// </summary>
        internal static void HideDialog(BrowserForm window)
        {
            desktop.RemoveWindow(window);
        }
        /// <summary>
        /// Prepares a base form that this form embeds. The base form is marked embedded and gets
        /// its property overrides applied across all of its controls. It then shares its event
        /// subscribers with this form and runs its load handler last.
        /// </summary>
        private void InitializeBaseForm(Form baseForm)
        {
            baseForm.isEmbedded = true;
            baseForm.isBaseForm = true;
            foreach (PropertyOverride propertyOverride in baseForm.propertyOverrides)
            {
                propertyOverride.Apply(baseForm, Utils.GetAllControls(baseForm));
            }
            // Only events declared by types in this namespace are copied.
            string str = "Elmerio.TD.Runtime.SalWindows";
            foreach (EventInfo eventInfo in this.GetType().GetEvents())
            {
                if ((eventInfo.DeclaringType.Namespace.Equals(str)))
                {
                    // Each event is read from a private field named after the event plus "Event",
                    // for example "ClickEvent" for Click. The field is looked up on the base type
                    // of the base form's runtime type. InvokeMember throws when no such field
                    // exists.
                    string name = eventInfo.Name + "Event";
                    MulticastDelegate multicastDelegate = (MulticastDelegate)baseForm.GetType().BaseType.InvokeMember(name, BindingFlags.GetField | BindingFlags.Instance | BindingFlags.NonPublic, null, baseForm, null);
                    if (multicastDelegate != null)
                    {
                        // Every subscriber of the base form's event is also subscribed to the same
                        // event on this form.
                        Delegate[] invocationList = multicastDelegate.GetInvocationList();
                        foreach (Delegate handler in invocationList)
                        {
                            eventInfo.AddEventHandler(this, handler);
                        }
                    }
                }
            }
            baseForm.OnLoaded(null, null);
        }


        /// <summary>
        /// Does nothing, but callers still build their message strings.
        /// </summary>
        public static void Log(string str) { }

        /// <summary>
        /// Records this form as activated: status bar keyboard indicators and status text are
        /// refreshed, and the form moves to the end of its MDI parent's activationOrder, or else
        /// its owner's. The last entry is therefore the most recently activated form. Embedded
        /// forms leave the order unchanged.
        /// </summary>
        private void MarkActivated()
        {
            if (statusBar != null && keyboard != null)
            {
                statusBar.Refresh(keyboard);
            }
            MarkControlActivated();
            if (!isEmbedded)
            {
                if (MdiParent != null)
                {
                    MdiParent.activationOrder.Remove(this);
                    MdiParent.activationOrder.Add(this);
                }
                else if (Owner != null)
                {
                    Owner.activationOrder.Remove(this);
                    Owner.activationOrder.Add(this);
                }
            }
        }

        /// <summary>
        /// A null status text on the active control leaves the current status bar text in place.
        /// </summary>
        private void MarkControlActivated()
        {
            if (activeControl != null && activeControl.StatusText != null)
            {
                StatusBarText = activeControl.StatusText;
            }
        }
        /// <summary>
        /// Returns a new MainMenu filled with copies of this form's menu items through
        /// MergeMenuItems, or null without a menu.
        /// </summary>
        private System.Windows.Controls.Menu CloneMenu()
        {
            if (menu == null)
            {
                return null;
            }
            System.Windows.Controls.Menu mainMenu = new MainMenu();
            MergeMenuItems(mainMenu, menu);
            return mainMenu;
        }
        /// <summary>
        /// Rebuilds this form's menu from fromForm's menu. The form's own items come from
        /// clonedMenu when fromForm is this form or has an empty or missing menu. The before and
        /// after hooks bracket the rebuild.
        /// </summary>
        private void ReplaceMenuItems(Form fromForm)
        {
            if (menu != null)
            {
                BeforeMainMenuCleared(menu);
                menu.Items.Clear();
                if (fromForm == this || fromForm.menu == null || fromForm.menu.Items.Count == 0)
                {
                    MergeMenuItems(menu, clonedMenu);
                }
                else
                {
                    MergeMenuItems(menu, fromForm.menu);
                }
                AfterMainMenuUpdated(menu);
                // Without a real menu bar, an empty menu is collapsed, along with its decorator
                // when there is one. OnSizeChanged then lays the form out again for the changed
                // height.
                if (!hasRealMenubar)
                {
                    Visibility visibility = (menu.Items.Count == 0) ? Visibility.Collapsed : Visibility.Visible;
                    if (menuDecorator == null)
                    {
                        LayoutGrid layoutGrid = menu.Parent as LayoutGrid;
                        layoutGrid.SetElementVisibility(menu, visibility);
                    }
                    else
                    {
                        LayoutGrid decoratorGrid = menuDecorator.Parent as LayoutGrid;
                        decoratorGrid.SetElementVisibility(menuDecorator, visibility);
                    }
                    menu.Visibility = visibility;
                    OnSizeChanged(this, null);
                }
            }
        }
        /// <summary>
        /// Swaps the ribbon element in the layout grid instead of merging tabs. backupRibbon comes
        /// back when fromForm is this form or has no tabs. Otherwise the child's ribbon moves into
        /// this grid, sized to this form's width, and takes over the current decorator.
        /// </summary>
        private void ReplaceRibbonItems(Form fromForm)
        {
            if (ribbon != null)
            {
                if (fromForm == this || fromForm.ribbon == null || fromForm.ribbon.Tabs.Count == 0)
                {
                    backupRibbon.Width = ActualWidth;
                    (ribbon.Parent as LayoutGrid).Replace(backupRibbon, ribbon);
                    ribbon = backupRibbon;
                }
                else
                {
                    fromForm.ribbon.Width = ActualWidth;
                    (ribbon.Parent as LayoutGrid).Replace(fromForm.ribbon, ribbon);
                    fromForm.ribbon.Decorator = ribbon.Decorator;
                    ribbon = fromForm.ribbon;
                }
            }
        }
        /// <summary>
        /// Merges childControl's items into parentControl by Text. A match recurses into the
        /// existing item, and a miss queues a copy that is appended after the scan. FindMenuItem
        /// therefore never sees the queued copies, so two child items with the same text both end
        /// up as new items. The return value counts new items at this level only.
        /// </summary>
        private int MergeMenuItems(ItemsControl parentControl, ItemsControl childControl)
        {
            List<ImageMenuItem> list = new List<ImageMenuItem>();
            foreach (UIElement item in childControl.Items)
            {
                if (item is ImageMenuItem)
                {
                    ImageMenuItem imageMenuItem = (ImageMenuItem)item;
                    object text = imageMenuItem.Text;
                    ImageMenuItem existingItem = FindMenuItem(parentControl, text);
                    if (existingItem == null)
                    {
                        list.Add(new ImageMenuItem(imageMenuItem));
                    }
                    else
                    {
                        MergeMenuItems(existingItem, imageMenuItem);
                    }
                }
            }
            ImageMenuItem firstWindowsMenu = null;
            foreach (ImageMenuItem newItem in list)
            {
                // Each new Windows menu gets a trailing separator if it lacks one. The first one
                // also receives copies of the window-list entries from the previous windowsMenu,
                // and it replaces windowsMenu afterwards.
                if (newItem.IsWindowsMenu)
                {
                    if (newItem.Items.Count == 0 || !(newItem.Items[newItem.Items.Count - 1] is Separator))
                    {
                        newItem.Items.Add(new Separator());
                    }
                    if (firstWindowsMenu == null)
                    {
                        // The count, taken after the separator is added, marks where the window
                        // list starts. For example, Cascade and Tile plus the separator give 3.
                        initialWindowsMenuItemCount = newItem.Items.Count;
                        if (windowsMenu != null)
                        {
                            foreach (object entry in windowsMenu.Items)
                            {
                                if (entry is ImageMenuItem)
                                {
                                    ImageMenuItem windowEntry = (ImageMenuItem)entry;
                                    if (windowEntry.Command != null)
                                    {
                                        // Only entries whose command raises a window are copied,
                                        // so fixed commands are not duplicated.
                                        if (windowEntry.Command is RaiseWindowCommand)
                                        {
                                            ImageMenuItem windowEntryCopy = new ImageMenuItem(windowEntry);
                                            windowEntryCopy.ForceMnemonicToDisplay();
                                            newItem.Items.Add(windowEntryCopy);
                                        }
                                    }
                                }
                            }
                        }
                        firstWindowsMenu = newItem;
                    }
                }
                parentControl.Items.Add(newItem);
            }
            if (firstWindowsMenu != null)
            {
                windowsMenu = firstWindowsMenu;
            }
            return list.Count;
        }
        /// <summary>
        /// Public opening always allows a docking dialog to float.
        /// </summary>
        public void Open(bool dialog)
        {
            Open(dialog, canFloat: true);
        }
        /// <summary>
        /// Builds the container for the form and shows it, and returns at once when the form
        /// already has a parent. Exceptions are logged and rethrown.
        /// </summary>
        private void Open(bool dialog, bool canFloat)
        {
            if (Parent != null)
            {
                return;
            }
            Log("open " + this.Name);
            try
            {
                // The browser desktop is created once, by the first form opened with a
                // StartupPage, and that form becomes desktopForm.
                if (StartupPage != null && desktop == null)
                {
                    Log("creating browser desktop");
                    desktop = new BrowserDesktop();
                    desktopForm = this;
                    StartupPage.Content = desktop;
                }
                Application.Log("Start Open " + Name);
                IsModal = dialog;
                ConfigureFormLayout();
                // The initial size is recorded after layout and before the adjustments below.
                InitialWidth = Width;
                InitialHeight = Height;
                controls = new ControlList(this);
                int sameTypeCount = 0;
                // Cascades the position by 20 per already-open form of the same type. For example,
                // two open give an offset of 40.
                foreach (Form openForm in openForms)
                {
                    if (openForm.GetType() == GetType())
                    {
                        sameTypeCount++;
                    }
                }
                Left += (sameTypeCount * 20);
                top += (sameTypeCount * 20);
                // The MDI child container is built only once per form.
                if (MdiParent != null && !mdiChildConfigured)
                {
                    containingForm = new MdiChildForm(this);
                    (containingForm).Initialize(this);
                    mdiChildConfigured = true;
                }
                IsOpen = true;

                // A visible status bar takes 25 off the form's height. A NaN height stays NaN.
                if (statusBar != null && statusBar.Visibility == Visibility.Visible)
                {
                      this.Height -= 25;
                }

                Log("checking mdi child form");
                
                // The container is chosen in this order: MDI child, docking dialog when both the
                // form and its owner allow it, then a standard window for dialogs, without a
                // StartupPage or while any modal window is up, and otherwise a browser window on
                // the desktop.
                if (GetFormType() == ParentFormType.MdiChildForm)
                {
                    Log("Found mdi child form");
                    // A maximized child is made the selected window of a maximized MDI host.
                    if (windowState == FormWindowState.Maximized)
                    {
                        StandardMdiHost standardMdiHost = MdiParent.dockSite.Workspace.Content as StandardMdiHost;
                        standardMdiHost.AreWindowsMaximized = true;
                        standardMdiHost.SelectedItem = containingForm;
                    }
                    if (icon != null)
                    {
                        containingForm.Icon = Utils.GetIconSource(icon);
                    }
                    (containingForm as MdiChildForm).CanStandardMdiMaximize = maximizeBox;
                    (containingForm as MdiChildForm).CanStandardMdiMinimize = minimizeBox;
                    UpdateMDIParentTitle();
                    (containingForm as MdiChildForm).MoveOffScreen();
                    IsContentRendered = true;
                    // The child is only added to the parent's dock site and opened when the parent
                    // has finished opening. Otherwise this method does not add it.
                    if (MdiParent.isCompletelyOpen)
                    {
                        MdiParent.dockSite.AddWindow(containingForm as MdiChildForm);
                        AdjustWindowSize();
                        (containingForm as MdiChildForm).Open();
                    }
                }
                else if (AllowDockToParent && owner != null && owner.AllowChildDocking)
                {
                    Log("checking for docking dialog");
                    if (containingForm == null)
                    {
                        // A docking dialog stacks the form above a new status bar inside a docking
                        // form. ConfigureDocking opens with canFloat false, so such windows cannot
                        // float.
                        LayoutGrid layoutGrid = new LayoutGrid(Brushes.Purple);
                        firstForm = false;
                        IsContentRendered = true;
                        SetBorderStyle();
                        layoutGrid.Add(this, isStar: true);
                        layoutGrid.Add(CreateStatusBar(), isStar: false);

                        AddToMDIWindowMenu();
                        containingForm = CreateDockingForm(layoutGrid);
                        ((containingForm as DockingForm)).CanFloat = canFloat;
                        containingForm.Initialize(this);
                    }
                }
                else if (dialog || StartupPage == null || modalWindows.Count != 0)
                {
                    Log("checking for a normal form");
                    if (containingForm == null)
                    {
                        firstForm = false;
                        containingForm = new StandardForm(this)
                        {
                            WindowState = ToWindowState(windowState)
                        };
                        containingForm.Initialize(this);
                        SetBorderStyle();
                    }
                    if (dialog)
                    {
                        Form form = owner;

                        // A dialog owned by an MDI child uses the MDI parent's window as owner,
                        // because the child's container does not cast to StandardForm and would
                        // leave the dialog without an owner.
                        if (form != null && form.IsMdiChild)
                        { 
                            form = form.MdiParent;
                        }

                        // ShowDialog blocks until the dialog closes, so the code after it runs
                        // only then.
                        ShowDialog(containingForm as StandardForm, (form == null) ? null : (form.containingForm as StandardForm));
                    }
                    else
                    {
                        (containingForm as StandardForm).Show();
                    }
                }
                else
                {
                    Log("Checking for browser form content");
                    if (containingForm == null)
                    {
                        firstForm = false;
                        containingForm = new BrowserForm(this)
                        {
                            WindowState = ToWindowState(windowState)
                        };
                        containingForm.Initialize(this);
                        desktop.AddWindow(containingForm as BrowserForm);
                    }
                }
                WindowState = windowState;
                // A form that closed during a modal run is not added to openForms.
                if (!IsClosing)
                {
                    openForms.Add(this);
                }
                Log("Successful open");
            }
            catch (Exception ex)
            {
                Log("open got exception " + ex.Message + "\n" + ex.StackTrace);
                // Rethrown after logging so the caller learns that the form did not open.
                throw;
            }
            Application.Log("End Open " + Name);
        }

        /// <summary>
        /// Makes this the focused and active form and brings its container forward. An unselected
        /// MDI child returns false when it has no dock site. Otherwise it is activated and takes
        /// over the parent's title and menu. Other container types just return true.
        /// </summary>
        public bool Raise()
        {
            focusForm = this;
            ActiveForm = this;
            switch (GetFormType())
            {
                case ParentFormType.StandardForm:
                    (containingForm as StandardForm).Activate();
                    break;
                case ParentFormType.BrowserForm:
                    desktop.ActiveWindow = (containingForm as BrowserForm);
                    break;
                case ParentFormType.MdiChildForm:
                    if (!(containingForm as MdiChildForm).IsSelected)
                    {
                        if ((containingForm as MdiChildForm).DockSite == null)
                        {
                            return false;
                        }
                        containingForm.Activate();
                        UpdateMDIParentTitle();
                        ConfigureMdiParentMenu();
                    }
                    break;
            }
            return true;
        }

        /// <summary>
        /// Removes copied items from control, recursing only into items that are not copies. They
        /// are collected first, because the Items collection cannot change while it is being
        /// enumerated.
        /// </summary>
        private void RemoveClonedMenuItems(ItemsControl control)
        {
            List<ImageMenuItem> list = new List<ImageMenuItem>();
            foreach (UIElement item in control.Items)
            {
                if (item is ImageMenuItem)
                {
                    ImageMenuItem imageMenuItem = (ImageMenuItem)item;
                    if (imageMenuItem.ClonedFrom == null)
                    {
                        RemoveClonedMenuItems(imageMenuItem);
                    }
                    else
                    {
                        list.Add(imageMenuItem);
                    }
                }
            }
            foreach (ImageMenuItem clonedItem in list)
            {
                control.Items.Remove(clonedItem);
            }
        }
        /// <summary>
        /// Returns the nearest Form ancestor, or null when there is none.
        /// </summary>
        public static Form FindForm(object control)
        {
            return (Form)GetAncestorOfType(control, typeof(Form));
        }
        /// <summary>
        /// A ToolBar ancestor takes precedence over a Form ancestor.
        /// </summary>
        public static IControl FindFormOrToolbar(object control)
        {
            object ancestorOfType = GetAncestorOfType(control, typeof(ToolBar));
            if (ancestorOfType == null)
            {
                ancestorOfType = (IControl)GetAncestorOfType(control, typeof(Form));
            }
            return (IControl)ancestorOfType;
        }
        /// <summary>
        /// Climbs from an embedded form to the next form above its parent. It stops at a
        /// non-embedded form, at an embedded form without a parent, or at null.
        /// </summary>
        private static Form FindNonEmbeddedForm(object control)
        {
            Form form;
            for (form = FindForm(control); form != null && form.isEmbedded && form.Parent != null; form = FindForm(form.Parent))
            {
            }
            return form;
        }


        /// <summary>
        /// An embedded form draws its own border: none, or 1 pixel black. Otherwise the window
        /// style follows formBorderStyle when there is a control box, and becomes ToolWindow when
        /// there is none. It is applied only to standard and browser containers.
        /// </summary>
        internal void SetBorderStyle()
        {
            WindowStyle windowStyle = WindowStyle.SingleBorderWindow;
            if (isEmbedded)
            {
                if (formBorderStyle == FormBorderStyle.None)
                {
                    BorderThickness = new Thickness(0);
                }
                else
                {
                    BorderBrush = Brushes.Black;
                    BorderThickness = new Thickness(1);
                }
            }
            else
            {
                if (controlBox)
                {
                    // Border styles not listed keep the SingleBorderWindow default.
                    switch (formBorderStyle)
                    {
                        case FormBorderStyle.None:
                            windowStyle = WindowStyle.None;
                            break;
                        case FormBorderStyle.FixedSingle:
                            windowStyle = WindowStyle.SingleBorderWindow;
                            break;
                        case FormBorderStyle.Fixed3D:
                            windowStyle = WindowStyle.ThreeDBorderWindow;
                            break;
                        case FormBorderStyle.FixedToolWindow:
                            windowStyle = WindowStyle.ToolWindow;
                            break;
                    }
                }
                else
                {
                    windowStyle = WindowStyle.ToolWindow;
                }
                if (GetFormType() == ParentFormType.StandardForm)
                {
                    (containingForm as StandardForm).WindowStyle = windowStyle;
                }
                else if (GetFormType() == ParentFormType.BrowserForm)
                {
                    (containingForm as BrowserForm).WindowStyle = windowStyle;
                }
            }
        }

        /// <summary>
        /// For a resizable standard window, both boxes give CanResize, only minimize gives
        /// CanMinimize, and any other combination gives NoResize. A non-resizable standard window
        /// gets NoResize, and a non-resizable MDI child takes its box settings. A resizable MDI
        /// child is left unchanged.
        /// </summary>
        private void SetResizeMode()
        {
            if (resizable)
            {
                if (GetFormType() == ParentFormType.StandardForm)
                {
                    if (minimizeBox && maximizeBox)
                    {
                        (containingForm as StandardForm).ResizeMode = ResizeMode.CanResize;
                    }
                    else if (minimizeBox)
                    {
                        (containingForm as StandardForm).ResizeMode = ResizeMode.CanMinimize;
                    }
                    else
                    {
                        (containingForm as StandardForm).ResizeMode = ResizeMode.NoResize;
                    }
                }
            }
            else
            {
                if (GetFormType() == ParentFormType.StandardForm)
                {
                    (containingForm as StandardForm).ResizeMode = ResizeMode.NoResize;
                    return;
                }
                if (GetFormType() == ParentFormType.MdiChildForm)
                {
                    (containingForm as MdiChildForm).CanStandardMdiMaximize = maximizeBox;
                    (containingForm as MdiChildForm).CanStandardMdiMinimize = minimizeBox;
                }
            }
        }
        /// <summary>
        /// Shows a modal window, and lists it on the taskbar only when it has no owner. On a
        /// browser desktop with no owner or the main window as owner, the desktop is disabled and
        /// the window sits on modalWindows while it is shown. Open reads that stack to pick
        /// standard windows during modal runs.
        /// </summary>
        internal static void ShowDialog(Window dialog, Window owner)
        {
            Window mainWindow = System.Windows.Application.Current.MainWindow;
            dialog.ShowInTaskbar = (owner == null);

            if (owner == mainWindow || owner == null)
            {
                if (desktop != null)
                {
                    dialog.Owner = mainWindow;
                    desktop.IsEnabled = false;
                    if (dialog is StandardForm)
                    {
                        Form form = (dialog as StandardForm).Form;
                        if (form != desktopForm)
                        {
                            // The dialog's form is made a child of desktopForm, unless it is
                            // desktopForm itself.
                            form.Owner = desktopForm;
                        }
                    }
                    modalWindows.Push(dialog);
                    dialog.ShowDialog();
                    modalWindows.Pop();
                    desktop.IsEnabled = true;
                    return;
                }
            }
            dialog.Owner = owner;
            dialog.ShowDialog();
        }
    }
}
