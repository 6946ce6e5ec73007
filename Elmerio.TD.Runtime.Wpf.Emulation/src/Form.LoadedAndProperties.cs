/*
 * Runs a form's load sequence when WPF raises Loaded. It collects every control, binds named
 * controls to matching private fields by reflection, and builds the mnemonic, accelerator and
 * radio-group tables. It then sets up grid data sources and turns the menu into a ribbon or a
 * decorated MDI menu. After that it raises load, focus and activation events in a fixed order and
 * posts the final shown step to the dispatcher. The loaded and loading flags guard the sequence,
 * and the allControls list it builds is later read by FirstControl, OnSizeChanged and AllControls.
 * The remaining members keep the form's size-dependent parts in step and expose its properties,
 * including the static ActiveForm, which switches native control visibility between the old and
 * new host windows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using System.Reflection;
using System.Windows;
using System.Diagnostics;
using System.Windows.Media;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.ComponentModel;
using System.Windows.Threading;

using LDataTable = System.Data.DataTable;
using System.Diagnostics.CodeAnalysis;

using ActiproSoftware.Windows.Controls.Docking;
using System.Windows.Shell;
using ActiproSoftware.Windows.Themes;
using DockingWindow = ActiproSoftware.Windows.Controls.Docking.DockingWindow;
using Point = System.Windows.Point;





namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public partial class Form : UserControl, IControl, IInputElement, IDockingControl, INativeControl
    {
        /// <summary>
        /// WPF can raise Loaded more than once for the same element, so all the set-up below sits
        /// behind the loaded/loading guard. Exceptions are caught at the end, and the guard is not
        /// reset.
        /// </summary>
        void OnLoaded(object sender, RoutedEventArgs e)
        {
            Log("entry to OnLoaded");
            // loaded is set before the control loop and never cleared, so any later Loaded event
            // returns here, even if an earlier run failed part way.
            if (loaded || loading) return;
            try
            {

                Log("OnLoad " + Name);
                Application.Log("Start OnLoaded " + Name);
                ConfigureFormLayout();
                List<TabControl> tabControls = new List<TabControl>();
                // Holds each radio group name that already has a checked button; the first button
                // met in a group is checked and later ones are left alone.
                var radioGroups = new HashSet<string>();
                // Counts the GroupBox and TabPage controls passed so far in allControls order. A
                // RadioButton with no GroupName, or a radio-style OptionButton, joins "Group" plus
                // this count. For example, a button after one group box becomes "Group1", and one
                // before any group box becomes "Group0".
                int groupnum = 0;
                allControls = Utils.GetAllControls(this);
                controls = new ControlList(this);

                IsTabStop = false;


                // FirstControl reads allControls, so this must come after the list is built. The
                // toolbar and status bar are added only afterwards, so they are never picked for
                // initial focus.
                activeControl = FirstControl;

                AllowDrop = true;
                // loading stays true until near the end of the sequence, and loaded stays true for
                // good.
                loaded = true;
                loading = true;

                // The toolbar's controls join allControls here, so the loop below also registers
                // their mnemonics, accelerators and fields.
                if (toolbar != null) {
                    controls.AddControl(toolbar);
                    allControls.AddRange(Utils.GetAllControls(toolbar));
                }

                if (hasStatusBar && !isEmbedded) InitializeStatusBar();
                // The status bar stands in the window's layout, outside the canvas; it is listed
                // among the form's controls, as the toolbar is, so the controls find it there.
                if (statusBar != null) controls.AddControl(statusBar);
                MarkControlActivated();
                foreach (var control in allControls)
                {
                    string name = control.InternalName;
                    // Gives the WPF element its name and, when a private instance field of the
                    // same name can hold it, stores the control there. GetField on the runtime
                    // type does not return private fields declared in a base class. The accept and
                    // cancel lookups further down read these fields.
                    if (!String.IsNullOrEmpty(name) && control is FrameworkElement)
                    {
                        FieldInfo info = GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic);
                        (control as FrameworkElement).Name = name;
                        if (info != null && info.FieldType.IsAssignableFrom(control.GetType())) info.SetValue(this, control);
                    }

                    if (control is Form)
                    {
                        // A nested Form is set up through InitializeBaseForm instead of the
                        // handling for ordinary controls.
                        InitializeBaseForm(control as Form);
                    }
                    else if (control is TabControl)
                    {

                        var tc = (control as TabControl);
                        tabControls.Add(tc);
                        // Each page's content gets the form's font family, size, style and weight
                        // set as local values before the page's own Loaded step runs.
                        foreach (TabPage page in tc.TabPages)
                        {
                            var fe = (page.Content as FrameworkElement);
                            if (fe != null)
                            {
                                fe.SetValue(FontFamilyProperty, FontFamily);
                                fe.SetValue(FontSizeProperty, FontSize);
                                fe.SetValue(FontStyleProperty, FontStyle);
                                fe.SetValue(FontWeightProperty, FontWeight);

                            }
                            page.Loaded();
                        }
                    }
                    else if (control is Button)
                    {
                        var b = control as Button;
                        var mn = b.Mnemonic;
                        var accel = b.Accelerator;

                        // Several buttons can share a mnemonic, so each key maps to a list that is
                        // filled in enumeration order.
                        if (mn != Key.None)
                        {
                            List<Button> buttons;
                            if (!mnemonicsToButtons.TryGetValue(mn, out buttons))
                            {
                                mnemonicsToButtons[mn] = buttons = new List<Button>();
                            }
                            buttons.Add(b);
                        }
                        if (accel != Key.None)
                        {
                            // Accelerators are stored under Key.Enter, so lookups by either key
                            // name find the same list.
                            if (accel == Key.Return) accel = Key.Enter;
                            List<Button> buttons;
                            if (!acceleratorToButtons.TryGetValue(accel, out buttons))
                            {
                                acceleratorToButtons[accel] = buttons = new List<Button>();
                            }
                            buttons.Add(b);
                        }
                    }
                    else if (control is Splitter)
                    {
                        // Only one splitter is kept; if there are several, the last one enumerated
                        // wins.
                        splitter = control as Splitter;
                    }
                    else if (control is Label)
                    {
                        var l = control as Label;
                        var mn = l.Mnemonic;

                        if (mn != Key.None)
                        {
                            // A label's mnemonic targets the control after it in its parent's
                            // Controls, wrapping to the start. For a label at index 2 of 3
                            // siblings, (2 + 1) % 3 = 0 selects the first sibling. A later label
                            // with the same key overwrites the entry.
                            var parent = l.ParentControl;
                            int idx = parent.Controls.IndexOf(l);
                            var victim = parent.Controls[(idx + 1) % parent.Controls.Count];
                            labelMnemonics[mn] = victim;


                        }
                    }
                    else if (control is NavigationPane)
                    {
                        (control as NavigationPane).RelocateControls();
                    }
                    else if (control is DataGrid.ExtendedDataGrid)
                    {
                        var grid = control as DataGrid.ExtendedDataGrid;
                        // Looks for a public method on the form named "Get" + name + "DataSource"
                        // and binds its result as the items source. A grid named "dgOrders" uses
                        // GetdgOrdersDataSource. On an ITopLevelGrid form, a grid outside any
                        // ToolBar uses the form's own Name instead. The method must take no
                        // parameters, or Invoke throws and the outer catch reports it.
                        var dataSourceName = grid.Name;
                        if (this is ITopLevelGrid && !grid.HasAncestorOfType(typeof(ToolBar))) dataSourceName = Name;
                        MethodInfo info = GetType().GetMethod("Get" + dataSourceName + "DataSource");
                        if (info != null)
                        {
                            grid.ItemsSource = info.Invoke(this, new object[] { });
                        }
                        
                    }
                    else if (control is GroupBox | control is TabPage)
                    {
                        groupnum++;
                    }
                    else if (control is RadioButton)
                    {
                        var group = control as RadioButton;
                        // An explicit GroupName is kept; otherwise the button joins the numbered
                        // group of the nearest preceding group box or tab page.
                        string grpname = String.IsNullOrEmpty(group.GroupName) ? "Group" + groupnum.ToString() : group.GroupName;

                        //if mnemonics clicked, we need to get the right radio buttons that may not have focus when we get the event
                        if (group.Mnemonic != Key.None)
                        {
                            // Mnemonics map to lists of radio buttons so that a key press can
                            // reach buttons that do not have focus.
                            if (!mnemonicsToRadioButtons.TryGetValue(group.Mnemonic, out var buttons))
                            {
                                mnemonicsToRadioButtons[group.Mnemonic] = buttons = new List<RadioButton>();

                            }

                            buttons.Add(group);
                        }

                        group.GroupName = grpname;

                        if (!radioGroups.Contains(grpname))
                        {
                            group.IsChecked = true;
                            radioGroups.Add(grpname);
                        }
                    }
                    else if (control is OptionButton)
                    {
                        
                        var loc = control as OptionButton;
                        // A check-style OptionButton gets a group named after itself and starts
                        // unchecked, so it toggles on its own. The other styles ignore their own
                        // GroupName and share the numbered group with radio buttons, and the
                        // radioGroups set ensures only the first one in the group is checked.
                        if (loc.ButtonStyle == BtnStyle.Check)
                        {
                            loc.GroupName = loc.Name;
                            loc.IsChecked = false;

                        }
                        else
                        {
                            string grname = "Group" + groupnum.ToString();
                            loc.GroupName = grname;


                            if (!radioGroups.Contains(grname))
                            {
                                loc.IsChecked = true;
                                radioGroups.Add(grname);
                            }
                        }

                    }

                    // A tile-to-parent control placed directly on a SalCanvas gets NaN width and
                    // height. In WPF this means automatic sizing, so the control fills the space
                    // it is given.
                    if (control is IDockingControl && (control as IDockingControl).TileToParent && control is FrameworkElement && (control as FrameworkElement).Parent is Elmerio.TD.Runtime.Wpf.Emulation.SalCanvas)
                    {
                        var c = control as FrameworkElement;
                        c.Width = double.NaN;
                        c.Height = double.NaN;

                    }
                    // ILoaded runs last for each control, after the type-specific set-up above.
                    if (control is ILoaded)
                    {
                        (control as ILoaded).Loaded();
                    }
                }

                EventArgs ordinaryEventArg = new EventArgs();
                // Starts as the menu and becomes the ribbon when one replaces it; the MDI-child
                // branch below removes whichever element this is.
                FrameworkElement toAddToCanvas = menu;
                FindMenuItems(Content as UIElement);

                if (menu != null)
                {
                    // The ribbon takes over from the menu. Its height is treated as 100, so the
                    // containing window grows by 100 minus the menu height; a 24-high menu adds
                    // 76. menu is then set to null, so the Menu property and later checks see only
                    // the ribbon.
                    if (Application.MenuBarAsRibbonBar)
                    {
                        backupRibbon = new Ribbon(this, menu);
                        ribbon = backupRibbon;
                        // An MDI child keeps its menu in place here; the block below removes it
                        // when the MDI parent already shows a menu or ribbon.
                        if (!IsMdiChild)
                        {
                            var mparent = menu.Parent as LayoutGrid;
                            double delta = 100 - menu.Height;
                            mparent.Replace(ribbon, menu);

                            if (containingForm != null)
                            {
                                containingForm.Height += delta;
                                if (containingForm.FormType == ParentFormType.MdiChildForm)
                                {
                                    (containingForm as MdiChildForm).StandardMdiHeight += delta;
                                }
                            }
                            ribbon.Width = Width;
                            toAddToCanvas = ribbon;
                        }
                        else
                        {
                            toAddToCanvas = menu;

                        }

                        menu = null;
                    }
                    else
                    {
                        // An MDI container keeps a clone of its menu and finds its first
                        // window-list item. That item is made to end with a separator, and its
                        // item count, including the separator, is recorded in
                        // initialWindowsMenuItemCount.
                        if (IsMdiContainer)
                        {
                            clonedMenu = CloneMenu();
                            foreach (System.Windows.Controls.MenuItem item in menu.Items)
                            {
                                if (item is ImageMenuItem && (item as ImageMenuItem).IsWindowsMenu)
                                {
                                    windowsMenu = item as ImageMenuItem;
                                    if (windowsMenu.Items.Count == 0 || !(windowsMenu.Items[windowsMenu.Items.Count - 1] is Separator))
                                        windowsMenu.Items.Add(new Separator());
                                    initialWindowsMenuItemCount = windowsMenu.Items.Count;
                                    break;
                                }
                            }
                        }
                        else toAddToCanvas = menu;
                    }
                }


                bool parentHasVisibleMenu = MdiParent != null && (MdiParent.menu != null || MdiParent.ribbon != null);
                // An MDI child does not show its own menu or ribbon when its MDI parent already
                // displays one, so the element is removed from its layout grid.
                if (IsMdiChild && toAddToCanvas != null && parentHasVisibleMenu)
                {
                    var parent = toAddToCanvas.Parent as LayoutGrid;
                    double top = Canvas.GetTop(toAddToCanvas);
                    parent.Remove(toAddToCanvas);
                }
                else if (IsMdiContainer && menu != null && menu.Parent is LayoutGrid && controlBox && menu.MenuItems.Count > 0)
                {
                    var parent = menu.Parent as LayoutGrid;

                    var smdi = dockSite.Workspace.Content as StandardMdiHost;

                    parent.Children.Remove(menu);
                    menuDecorator = new MenuDecorator(smdi, menu);
                    Grid.SetRow(menuDecorator, Grid.GetRow(menu));
                    Grid.SetColumn(menuDecorator, Grid.GetColumn(menu));
                    Grid.SetColumnSpan(menuDecorator, Grid.GetColumnSpan(menu));                   
                    menuDecorator.Background = menu.Background;
                    parent.Children.Add(menuDecorator);
                }

                // Accept and cancel buttons are read from the private fields filled in the control
                // loop. The cancel button is looked up only when AcceptButtonName is also set, and
                // only a Button accept control is marked IsDefault.
                if (!String.IsNullOrEmpty(AcceptButtonName))
                {
                    FieldInfo accept = GetType().GetField(AcceptButtonName, BindingFlags.Instance | BindingFlags.NonPublic);
                    FieldInfo cancel = String.IsNullOrEmpty(CancelButtonName) ? null : GetType().GetField(CancelButtonName, BindingFlags.Instance | BindingFlags.NonPublic);

                    //WPF specific

                    if (accept != null && typeof(IButtonControl).IsAssignableFrom(accept.FieldType))
                    {
                        AcceptButton = accept.GetValue(this) as IButtonControl;
                        if (AcceptButton is Button) (AcceptButton as Button).IsDefault = true;
                    }
                    if (cancel != null && typeof(IButtonControl).IsAssignableFrom(cancel.FieldType))
                    {
                        CancelButton = cancel.GetValue(this) as IButtonControl;
                    }
                }
                // A form hosted inside a tab page is flagged as embedded, runs OnLoad unless
                // running under Kaxaml, and notifies the page. It skips all activation and focus
                // handling.
                if (Parent != null && Parent.HasAncestorOfType(typeof(TabPage)))
                {
                    var page = Parent.GetAncestorOfType(typeof(TabPage)) as TabPage;
                    isEmbedded = true;
                    if(!Application.IsKaxaml) OnLoad(ordinaryEventArg);
                    page.ChildFormLoaded();
                }
                else if (!isBaseForm)
                {
                    if(!Application.IsKaxaml) OnLoad(ordinaryEventArg);
                    // The first form, shown with an empty startup page and no parent, activates
                    // directly because there is no earlier form to deactivate.
                    if (firstForm && StartupPage != null && StartupPage.Content == null && Parent == null)
                    {
                        if (activeControl != null)
                        {
                            activeControl.OnEnter(ordinaryEventArg);
                            activeControl.OnGotFocus(ordinaryEventArg);
                        }
                        
                        ConfigureMdiParentMenu();
                        OnActivated(ordinaryEventArg);
                        MarkActivated();
                        ActiveForm = this;
                    }
                    else if (GetFormType() == ParentFormType.MdiChildForm)
                    {
                        // Moving to a new MDI child first deactivates the previously focused form
                        // and validates its active control.
                        if (focusForm != null && focusForm.activeControl != null)
                        {
                            CancelEventArgs cea = new CancelEventArgs();
                            focusForm.OnDeactivate(ordinaryEventArg);
                            LabelEditor.StopEditing();
                            focusForm.activeControl.OnLeave(ordinaryEventArg);
                            focusForm.activeControl.OnLostFocus(ordinaryEventArg);
                            focusForm.activeControl.OnValidating(cea);
                            // If validation is cancelled, focus and activation go back to the
                            // previous form. OnLoaded ends here, so the steps that follow,
                            // including clearing loading, do not run for this form.
                            if (cea.Cancel)
                            {
                                OnLostFocus(ordinaryEventArg);
                                focusForm.activeControl.OnEnter(ordinaryEventArg);
                                focusForm.activeControl.OnGotFocus(ordinaryEventArg);
                                ConfigureMdiParentMenu();
                                OnActivated(ordinaryEventArg);
                                MarkActivated();
                              
                                ActiveForm = this;
                                focusForm.Activate();
                                return;
                            }
                            focusForm.activeControl.Focused = false;
                            focusForm.Focused = false;

                        }

                        focusForm = this;
                        ActiveForm = this; //WPF specific
                        // The form's own GotFocus and LostFocus are raised once here, before the
                        // active control's Enter and GotFocus.
                        OnGotFocus(ordinaryEventArg);
                        OnLostFocus(ordinaryEventArg);
                        //winform sets these twice
                        if (activeControl != null)
                        {
                            activeControl.OnEnter(ordinaryEventArg);
                            activeControl.OnGotFocus(ordinaryEventArg);
                        }
                        ConfigureMdiParentMenu();
                        OnActivated(ordinaryEventArg);
                        MarkActivated();
                        ActiveForm = this;
                        if (activeControl != null)
                        {
                            DoFocus(activeControl);
                        }
                        initialFocusSet = true;

                        // The MDI parent's ActiveMdiChild is set only after activation and focus
                        // are done.
                        if (MdiParent != null) MdiParent.ActiveMdiChild = this;
                    }
                    else
                    {
                        // Any other top-level form deactivates the previously focused form and its
                        // control, and clears their Focused flags, before taking focus.
                        if (focusForm != null)
                        {
                            CancelEventArgs cea = new CancelEventArgs();
                            LabelEditor.StopEditing();
                            focusForm.OnDeactivate(ordinaryEventArg);
                            if (focusForm.activeControl != null)
                            {
                                focusForm.activeControl.OnLeave(ordinaryEventArg);
                                focusForm.activeControl.OnLostFocus(ordinaryEventArg);
                                focusForm.activeControl.Focused = false;
                            }
                            focusForm.Focused = false;
                          
                        }

                        if (activeControl != null)
                        {
                            activeControl.OnEnter(ordinaryEventArg);
                            // An ExtendedDataGrid as the first control gets Enter but not GotFocus
                            // at this point. OnActivated and MarkActivated run only when there is
                            // an active control.
                            if (!(activeControl is DataGrid.ExtendedDataGrid))
                            {
                                activeControl.OnGotFocus(ordinaryEventArg);
                            }

                            OnActivated(ordinaryEventArg);
                            if (activeControl is TextBox)
                            {
                                var t = activeControl as TextBox;
                                // Puts the caret at the start of a non-empty text box with nothing
                                // selected.
                                if (t.Text.Length > 0) t.Select(0, 0);
                            }
                            MarkActivated();
                            ActiveForm = this;
                        }
                        initialFocusSet = true;

                        focusForm = this;
                    }

                    
                }

                //instantiate children
                foreach (var t in tabControls)
                {
                    // Tab controls are initialized only after OnLoad and activation have run.
                    t.Initialize();
                }

                // MdiChildren returns a copy, so this loop sees a fixed list. Each child's window
                // is added to the dock site and opened, and the window size is adjusted before
                // each open.
                foreach (var child in MdiChildren)
                {
                    dockSite.AddWindow(child.containingForm as MdiChildForm);
                    AdjustWindowSize();
                    (child.containingForm as MdiChildForm).Open();
                }

                // Clearing loading marks the end of the synchronous part; loaded stays true.
                loading = false;

                if (containingForm != null)
                {
                    containingForm.MoveOnScreen();
                    if (containingForm.FormType == ParentFormType.MdiChildForm)
                    {
                        (containingForm as MdiChildForm).Initialized = true;
                        // Turning AreWindowsMaximized off and back on makes the host apply
                        // maximizing again, now that this child is initialized. The same toggle is
                        // repeated in the idle callback below.
                        if (windowState == FormWindowState.Maximized && MdiParent != null)
                        {
                            var std = MdiParent.dockSite.Workspace.Content as StandardMdiHost;
                
                            std.AreWindowsMaximized = false;
                            std.AreWindowsMaximized = true;
                        }
                    }
                }
               
                Log("end onload");

                 // ContextIdle runs after the dispatcher finishes higher-priority work such as
                 // layout and rendering. Shown is therefore raised, and focus applied again, once
                 // the form has been laid out.
                 Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new Action(() =>
                {
                    if (windowState == FormWindowState.Maximized && MdiParent != null)
                    {
                        var std = MdiParent.dockSite.Workspace.Content as StandardMdiHost;
                        std.AreWindowsMaximized = false;
                        std.AreWindowsMaximized = true;
                    }
                    //set the isCompletelyOpen flag to indicate form was fully initialized
                    isCompletelyOpen = true;
                    OnShown(EventArgs.Empty);
                    if (activeControl != null)
                    {

                        DoFocus(activeControl);
                        if (activeControl is ComboBox)
                        {
                            (activeControl as ComboBox).InvalidateVisual();
                        }
                    }
                }));

                Application.Log("End OnLoaded " + Name);
            }
            catch (Exception e1)
            {
                // Any failure is shown to the user and logged. Because loaded is already true by
                // then, the load is not retried.
                Utils.Error("There was an error loading " + Name + "\n" + e1.Message);
                Log(e1.Message);
                Log(e1.StackTrace);
            }

        }

        


        /// <summary>
        /// Empty hook for subclasses, called last from OnSizeChanged with the same argument, which
        /// can be null.
        /// </summary>
        protected virtual void OnResize(EventArgs arg)
        {

            
        }
        //do resizing work always needed
        internal void OnSizeChanged(Object sender, SizeChangedEventArgs arg)
        {
            double newHeight;
            double newWidth;
            if (toolbar != null) toolbar.ResizeToForm(this);
            if (arg == null)
            {
                newWidth = double.IsNaN(Width) ? ActualWidth : Width;
                newHeight = double.IsNaN(Height) ? ActualHeight : Height;
            }
            else
            {
                newWidth = arg.NewSize.Width;
                newHeight = arg.NewSize.Height;
            }

            if (simpleToolBar != null) simpleToolBar.Width = newWidth;
            if (ribbon != null && !IsMdiChild) ribbon.Width = ActualWidth;
            if (menuDecorator != null) menuDecorator.Width = ActualWidth;

            foreach (var control in allControls)
            {
                if (control is PictureBox) (control as PictureBox).DoScaleToSize();
            }

            if (statusBar != null)
            {
                statusBar.Width = newWidth;
            }

               
            // Docking resize notifications are posted to the dispatcher so they run after the
            // current layout pass. They use the size computed above, so a null arg is supported.
            if (GetFormType() == ParentFormType.DockingForm)
            {
                var dockSize = new System.Windows.Size(newWidth, newHeight);
                Dispatcher.BeginInvoke(new Action(() =>
                {
                    OnDoDockResize(dockSize);
                    OnDoDockResizeNotify(dockSize);
                }));

            }
            OnResize(arg);
        }

        /// <summary>
        /// Empty virtual hooks; subclasses override them to react around main-menu changes.
        /// </summary>
        public virtual void AfterMainMenuUpdated(MainMenu menu)
        {

        }

        public virtual void BeforeMainMenuCleared(MainMenu menu)
        {

        }

        /// <summary>
        /// Picks the focusable control with the lowest TabIndex; on a tie the first one met wins,
        /// because the comparison is strict. For tab indexes 3, 1, 1 the second control is chosen.
        /// If no focusable control has a TabIndex under 100000, the first focusable one is used,
        /// and failing that the first control of any kind. A chosen TabControl with pages is
        /// replaced by its first page's FirstControl.
        /// </summary>
        private IControl FirstControl
        {
            get
            {
                
                IControl first = null;
                IControl alternate = null;

                IControl selected;
                int firstIndex = 100000;
                foreach (var c in allControls)
                {
                    int i = c.TabIndex;
                    if (c.Focusable && i < firstIndex)
                    {
                        firstIndex = i;
                        first = c;
                    }
                    else if (c.Focusable && alternate == null)
                    {
                        alternate = c;
                    }
                }
                // An empty control list gives no first control.
                if (first == null && allControls.Count == 0) return null;
                if (first != null) selected = first;
                else if (alternate != null) selected = alternate;
                else selected = allControls[0];//not focusable - this could be control box of main form or right click menu...?
                {

                    if (selected != null && selected is TabControl)
                    {
                        var tab = selected as TabControl;
                        if (tab.TabPages.Count != 0) selected = (tab.TabPages[0] as TabPage).FirstControl;
                    }

                    return selected;
                }
            }
        }
        internal NamedToolBarTray TopToolbarTray { get; set; }
        internal NamedToolBarTray LeftToolbarTray { get; set; }
        internal NamedToolBarTray RightToolbarTray { get; set; }
        internal NamedToolBarTray BottomToolbarTray { get; set; }


        /// <summary>
        /// Setting a new form hides the native controls of the previous form's host window. They
        /// stay visible when both forms share a window, or when the switch is between a docked tool
        /// window and an MDI child on the same dock site. The new host's native controls are then
        /// made visible.
        /// </summary>
        public static Form ActiveForm
        {
            get { return activeForm;  }
            set
            {
                var targetWindow = value == null ? null : FindNonEmbeddedForm(value);
                if (activeForm != value)
                {
                    //unhide the (visually) previously hidden but upper zorder spot modal form
                    
                    if (activeForm != null)
                    {
                        var currentWindow = FindNonEmbeddedForm(activeForm);
                        if (currentWindow != null)
                        {
                            //no more forms
                            if (value == null)
                            {
                                return;
                            }

                            bool restoreVis = false;

                            //if same window bail
                            if (targetWindow == currentWindow)
                            {
                                restoreVis = true;
                            }
                            //toolwindow switched to main mdi
                            else if (currentWindow.containingForm != null &&
                                     currentWindow.containingForm.FormType == ParentFormType.DockingForm &&
                                     targetWindow != null &&
                                     targetWindow.containingForm != null &&
                                     targetWindow.containingForm.FormType == ParentFormType.MdiChildForm &&
                                     (currentWindow.containingForm as DockingForm).GetDirectionRelativeToWorkspace() !=
                                     Direction.Unknown &&
                                     (currentWindow.containingForm as DockingForm).DockSite ==
                                     (targetWindow.containingForm as MdiChildForm).DockSite)
                            {
                                restoreVis = true;
                            }
                            //main mdi switched to toolwindow
                            else if (targetWindow != null &&
                                     targetWindow.containingForm != null &&
                                     targetWindow.containingForm.FormType == ParentFormType.DockingForm &&
                                     currentWindow.containingForm != null &&
                                     currentWindow.containingForm.FormType == ParentFormType.MdiChildForm &&
                                     (targetWindow.containingForm as DockingForm).GetDirectionRelativeToWorkspace() !=
                                     Direction.Unknown &&
                                     (targetWindow.containingForm as DockingForm).DockSite ==
                                     (currentWindow.containingForm as MdiChildForm).DockSite)
                            {
                                restoreVis = true;
                            }
                            
                            Utils.SetNativeControlVisibility(currentWindow.formCanvas, restoreVis);
                        }
                    }

                    activeForm = value;
                    activeForm?.SelectParentWindowMenuItem();

                    //bring any restored modal form forward
                    if (activeForm != null && targetWindow != null)
                    {
                        Utils.SetNativeControlVisibility(targetWindow.formCanvas, true);
                    }
                }
            }
        }

        /// <summary>
        /// Switches WPF shutdown between explicit shutdown and shutdown on last window close. Any
        /// exception is swallowed, including when no WPF Application exists, and the stored value
        /// still changes.
        /// </summary>
        public static bool AllowNoForms
        {
            get { return allowNoForms; }
            set
            {
                allowNoForms = value;
                try
                {
                    System.Windows.Application.Current.ShutdownMode = allowNoForms
                                                           ? System.Windows.ShutdownMode.OnExplicitShutdown
                                                           : System.Windows.ShutdownMode.OnLastWindowClose;
                }
                catch
                {
                }
            }
        }
        public Boolean AllowDockToParent { get; set; }
        public Boolean AccessoriesEnabled { get; set; }
        public Boolean IsContentRendered { get; set; }
        public Boolean IsEmbedded
        {
            get { return isEmbedded; }
            set
            {
                isEmbedded = value;
            }
        }
        public Boolean IsTopLevelGrid { get; set; }
        public Boolean IsDialog { get; set; }
        public StartPosition StartPosition { get; set; }
        public Boolean TileToParent { get; set; }
        public Double TopMargin { get; set; }
        public Double LeftMargin { get; set; }
        public Double BottomMargin { get; set; }
        public Double RightMargin { get; set; }
        public String BaseTypeName { get; set; }
        public String StatusText { get; set; }
        public String AcceptButtonName { get; set; }


        /// <summary>
        /// Static text shared by all forms: setting it updates every open form that has a status
        /// bar.
        /// </summary>
        public static String StatusBarText
        {
            get
            {
                return statusBarText;
            }
            set
            {
                statusBarText = value;
                foreach (var f in openForms)
                {
                    if (f.statusBar != null) f.statusBar.Text = value;
                }
            }
        }
        [Browsable(false)]
        public IControl ActiveControl
        {
            get
            {
                return activeControl;
            }
            // Focus moves only for a non-null value, after the control is marked as activated.
            set
            {
                activeControl = value;
                MarkControlActivated();
                if (value != null) DoFocus(value);
            }
        }
        public Form ActiveMdiChild { get; set; }

        /// <summary>
        /// Here for backwards compat, but not used for now.
        /// </summary>
        public DisplayStyle DisplayStyle
        {
            get;
            set;
        }
        /// <summary>
        /// Returns -1 when there is no ribbon or no tab is selected. On set, -1 is ignored, an
        /// index at or past the tab count throws, and without a ribbon any value is ignored.
        /// </summary>
        public int ActiveRibbonPage
        {
            get
            {
                if (ribbon == null || ribbon.SelectedTab == null) return -1;
                return ribbon.Tabs.IndexOf(ribbon.SelectedTab);
            }
            set
            {
                if (ribbon != null)
                {
                    if (value == -1) { return; }
                    if (value < ribbon.Tabs.Count) 
                    {
                        ribbon.SelectedTab = ribbon.Tabs[value] as RibbonTab; return;
                    }
                    throw new System.InvalidOperationException("Invalid argument to ActiveRibbonPage");
                }
            }
        }
        /// <summary>
        /// With a startup page, the application's main window is returned. Otherwise the active
        /// form's window is returned only when it is a standard form, and null in every other case.
        /// </summary>
        internal static System.Windows.Window ActiveWindow
        {
            get
            {
                if (StartupPage != null) return System.Windows.Application.Current.MainWindow;
                if (ActiveForm != null && ActiveForm.containingForm != null && ActiveForm.containingForm.FormType == ParentFormType.StandardForm) return (ActiveForm.containingForm as System.Windows.Window);
                return null;
            }
        }
        public Boolean AllowChildDocking { get; set; }
        /// <summary>
        /// The scroll flags are stored in fields, so the getters answer even when no scroller
        /// exists, and they are passed on to the scroller when there is one.
        /// </summary>
        public Boolean AutoScroll
        {
            get { return autoScroll; }
            set
            {
                autoScroll = value;
                if (scroller != null) scroller.AutoScroll = value;
            }
        }
        public Boolean VerticalScroll
        {
            get { return verticalScroll; }
            set
            {
                verticalScroll = value;
                if (scroller != null) scroller.VerticalScroll = value;
            }
        }
        public Boolean HorizontalScroll
        {
            get { return horizontalScroll; }
            set
            {
                horizontalScroll = value;
                if (scroller != null) scroller.HorizontalScroll = value;
            }
        }


        public String CancelButtonName { get; set; }
        /// <summary>
        /// When the content is not a Panel, each call returns a new empty collection, so elements
        /// added to it never reach the form.
        /// </summary>
        public UIElementCollection Children
        {
            get
            {
                object content = Content;
                if (content != null && content is Panel)
                {
                    return (content as Panel).Children;
                }
                return new UIElementCollection(this, this);
            }
        }
        /// <summary>
        /// Changing the control box or border style re-applies the border settings.
        /// </summary>
        public Boolean ControlBox
        {
            get { return controlBox; }
            set
            {
                controlBox = value;
                SetBorderStyle();
            }
        }
        public Boolean ContainsFocus
        {
            // True only for the form recorded as focused by the load and activation logic.
            get { return this == focusForm; }
        }
        public System.Windows.Size ContentSize
        {
            get
            {
                if (formCanvas != null)
                {
                    return Utils.GetContentSize(formCanvas);
                }
                // A form with no canvas reports a zero content size.
                return new System.Windows.Size(0, 0);
            }
        }

        public bool DesignMode
        {
            get { return false; }
        }
        /// <summary>
        /// The public setter applies the style through ConfigureDocking. SetDockStyle only stores
        /// the style and raises OnDock with the style's name.
        /// </summary>
        public DockStyle DockStyle
        {
            get { return dockStyle; }
            set
            {
                dockStyle = value;
                ConfigureDocking();
            }
        }
        internal void SetDockStyle(DockStyle style)
        {
            dockStyle = style;
            OnDock(style.ToString());
        }
        /// <summary>
        /// direction is a bit value (1 Left, 2 Top, 4 Right, 8 Bottom), checked against the
        /// orientations allowed by both this form and its Owner. 15 maps to Top, 16 maps to Fill
        /// without any check, and 3 or other values give None. For example, 4 with this form
        /// allowing Left|Right and the owner allowing Right gives Right; if the owner allows only
        /// Left, it gives None.
        /// </summary>
        public DockStyle ConvertToDockStyle(int direction)
        {
            var orientation = _dockingOrientation & Owner._dockingOrientation;
            DockStyle s = DockStyle.None;

            switch (direction)
            {

                case 1:
                    if ((orientation & DockingOrientationEnum.Left) != 0) s = DockStyle.Left; break;
                case 2:
                    if ((orientation & DockingOrientationEnum.Top) != 0) s = DockStyle.Top; break;
                case 4:
                    if ((orientation & DockingOrientationEnum.Right) != 0) s = DockStyle.Right; break;
                case 8:
                    if ((orientation & DockingOrientationEnum.Bottom) != 0) s = DockStyle.Bottom; break;
                case 15://top|bottom ; first priority
                    if ((orientation & DockingOrientationEnum.Top) != 0) s = DockStyle.Top; break;
                case 16:
                    s = DockStyle.Fill;
                    break;
                case 3:
                    break;
            }
            return s;
        }


        /// <summary>
        /// Only docking forms take part. The getter reports whether the window is docked, and the
        /// setter turns off auto-hide, then either re-docks through ConfigureDocking or hides the
        /// window.
        /// </summary>
        public Boolean DockSlide

        {
            get
            {
                if (GetFormType() == ParentFormType.DockingForm)
                {
                    var state = (containingForm as DockingForm).State;
                    return state == DockingWindowState.Docked;
                }
                return false;
            }
            set
            {
                if (GetFormType() == ParentFormType.DockingForm)
                {
                    ((DockingForm)containingForm).CanAutoHide = false;
                    
                    if (value) ConfigureDocking();
                    else (containingForm as DockingForm).AutoHide();
                }

            }
        }

        public DialogResult DialogResult { get; set; }
        public List<IControl> AllControls
        {
            get
            {
                return allControls;
            }
        }

        public FormBorderStyle FormBorderStyle
        {
            get
            {
                return formBorderStyle;
            }
            set
            {
                formBorderStyle = value;
                SetBorderStyle();
            }
        }
        public Canvas FormCanvas
        {
            get
            {
                return formCanvas;
            }
        }
        /// <summary>
        /// The ribbon takes precedence; once the ribbon replaces the menu during loading, the menu
        /// field is null.
        /// </summary>
        public Elmerio.TD.Common.IMenuItem Menu
        {
            get
            {
                if (ribbon != null) { Elmerio.TD.Common.IMenuItem ret = ribbon; return ret; }
                return menu;
            }
        }
        [TypeConverter(typeof(ImageConverter))]
        public virtual System.Drawing.Image Icon
        {
            get
            {
                return icon;
            }
            set
            {
                icon = value;
                if (containingForm != null) //do nothing if not created and opened yet
                {
                    containingForm.Icon = Utils.GetIconSource(value);
                }
            }
        }


        /// <summary>
        /// Handlers are always removed before being added again, so setting true twice still leaves
        /// one subscription of each.
        /// </summary>
        public Boolean IgnoreEvents
        {
            set
            {
                ignoreEvents = value;
                PreviewMouseDown -= HandlePreviewMouseDownIgnore;
                PreviewMouseUp -= HandlePreviewMouseUpIgnore;
                if (value) { PreviewMouseDown += HandlePreviewMouseDownIgnore; PreviewMouseUp += HandlePreviewMouseUpIgnore; }
            }
        }
        public double InitialHeight { get; set; }
        public double InitialWidth { get; set; }
        public Boolean IsMdiChild { get; set; }
        public Boolean IsMdiContainer { get; set; }
        public Boolean IsOpen { get; set; }
        private Boolean IsClosing { get; set; }
        public Boolean IsShown
        {
            get { return isShown; }
        }
        internal Boolean IsModal
        {
            get;
            set;
        }
        public Boolean KeyPreview { get; set; }
        public Boolean LogEvents
        {
            get { return logEvents; }
            set
            {
                logEvents = value;
            }
        }
        /// <summary>
        /// Changing MaximizeBox re-applies the resize mode.
        /// </summary>
        public Boolean MaximizeBox
        {
            get { return maximizeBox; }
            set
            {
                maximizeBox = value;
                SetResizeMode();
            }
        }
        /// <summary>
        /// Returns a snapshot array, so callers can iterate while children are added or removed.
        /// </summary>
        public Form[] MdiChildren
        {
            get
            {


                return mdiChildren.ToArray();
            }
        }
        public Form MdiParent { get; set; }


    }
}
