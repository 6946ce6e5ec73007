/*
 * Exposes a Form's window-level properties and methods by forwarding each one to the host recorded
 * in containingForm. The host's FormType decides the behaviour: a standard window, a browser form
 * on a desktop canvas, an MDI child inside a StandardMdiHost, or a docking form. Keyboard
 * traversal is handled by NextControl and PreviousControl, which order allControls by TabIndex; a
 * control whose TabIndex is Int32.MaxValue is instead ordered by its position in its parent panel
 * through NextInParent. Static state (focusForm, ActiveForm, openForms, the startup page or
 * window) is shared by all forms and is updated by Activate. Owner and ownedForms are kept in step
 * in both directions, and Close also closes every owned form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ActiproSoftware.Windows.Controls.Docking;
using Elmerio.TD.Runtime.SalSystem;
using Point = System.Windows.Point;

namespace Elmerio.TD.Runtime.Wpf.Emulation {
    public partial class Form : System.Windows.Controls.UserControl, IControl, IInputElement, IDockingControl, INativeControl
    {
        /// <summary>
        /// State of whether MinimizeBox is enabled or not
        /// </summary>
        public bool MinimizeBox
        {
            get { return minimizeBox; }
            set
            {
                minimizeBox = value;
                // SetResizeMode is re-run with the updated flag, so the host's resize mode changes
                // immediately rather than on the next layout.
                SetResizeMode();
            }
        }

        /// <summary>
        /// Static, so this one setting is shared by every Form instance rather than held per form.
        /// </summary>
        public static bool MapEnterToTab { get; set; }

        /// <summary>
        /// Returns the next (forward) or previous focusable, visible and enabled IControl sibling
        /// of element within its parent Panel, wrapping at both ends. It returns null when
        /// element's parent is not a Panel or no sibling qualifies.
        /// </summary>
        private IControl NextInParent(FrameworkElement element, bool forward)
        {
            var panel = element.Parent as Panel;
            IControl control = null;
            if (panel != null)
            {
                int incr = forward ? 1 : -1;
                int count = panel.Children.Count;
                int childIndex = panel.Children.IndexOf(element);
                // The loop runs exactly count times, so each child is examined once and element
                // itself is examined last. For example, with 4 children, element at index 3 and
                // forward set, the order is 0, 1, 2, 3.
                for (int i = 0; i < count; i++)
                {
                    childIndex += incr;
                    // Wrap-around: stepping back from index 0 moves to the last child, and
                    // stepping past the last child moves to index 0.
                    if (childIndex < 0)
                    {
                        childIndex = count - 1;
                    }
                    else if (childIndex == count)
                    {
                        childIndex = 0;
                    }
                    var child = panel.Children[childIndex] as IControl;
                    if (child != null && child.Focusable && child.Visible && child.IsEnabled)
                    {
                        control = child;
                        break;
                    }
                }
                // Inside a TabPage, a search that comes back to element itself or lands on the
                // page's FirstControl means the page has been cycled through. The search then
                // continues from the TabPage's own parent so that focus leaves the page.
                if (panel.Parent is TabPage)
                {
                    var tabPage = panel.Parent as TabPage;
                    if (control == element || control == tabPage.FirstControl)
                    {
                        control = NextInParent(tabPage.Parent as FrameworkElement, forward);
                    }
                }
            }
            return control;
        }

        /// <summary>
        /// Keeps the two sides of ownership in step. The form is removed from the previous owner's
        /// ownedForms and added to the new owner's list only if it is not already there. Assigning
        /// null simply detaches the form.
        /// </summary>
        public Form Owner
        {
            get { return owner; }
            set
            {
                if (owner != null)
                {
                    owner.ownedForms.Remove(this);
                }
                owner = value;
                if ((value != null) && !value.ownedForms.Contains(this))
                {
                    value.ownedForms.Add(this);
                }
            }
        }

        /// <summary>
        /// Finds the control that Tab should move to, starting from focusForm's active control
        /// rather than this form's. With no active control, the current index is treated as 0.
        /// </summary>
        private IControl NextControl
        {
            get
            {
                IControl currentControl = focusForm.activeControl;
                int currentTabIndex = (currentControl == null) ? 0 : currentControl.TabIndex;
                IControl retval = null;
                // For a control whose TabIndex is Int32.MaxValue, the order comes from its
                // position among its panel siblings. If NextInParent finds nothing, the normal
                // index scan below runs instead.
                if (currentTabIndex == Int32.MaxValue)
                {
                    if (currentControl != null && currentControl is FrameworkElement)
                    {
                        if ((retval = NextInParent(currentControl as FrameworkElement, true)) != null)
                        {
                            return retval;
                        }
                    }
                }
                IControl firstControl = null;
                // Starting the wrap target at 10000 means that a control with a TabIndex of 10000
                // or more can never become firstControl.
                int firstTabIndex = 10000;
                // Held as a long of Int32.MaxValue + 1 so that a control whose TabIndex is exactly
                // Int32.MaxValue still passes the strict less-than test below.
                long nextTabIndex = Int32.MaxValue + 1L;
                foreach (var control in allControls)
                {
                    int tabIndex = control.TabIndex;
                    if (control.Focusable && control.Visible && control.IsEnabled)
                    {
                        // A control whose index is below the running minimum becomes the
                        // wrap-around target and is also weighed as a next candidate.
                        if (tabIndex < firstTabIndex)
                        {
                            firstTabIndex = tabIndex;
                            firstControl = control;
                        }
                        // Picks the smallest TabIndex at or above the current one, skipping the
                        // current control. Because the test is a strict less-than, the first
                        // control met in allControls wins among equal indices. For example, with
                        // indices 1, 3 and 5 and the current control at 3, the result is 5.
                        if (tabIndex >= currentTabIndex && tabIndex < nextTabIndex && control != currentControl)
                        {
                            nextTabIndex = tabIndex;
                            retval = control;
                        }
                    }
                }
                if (retval != null)
                {
                    return retval;
                }
                // Nothing qualified after the current index, so the result wraps to the control
                // with the lowest index. For example, with indices 1, 3 and 5 and the current
                // control at 5, the result is 1.
                return firstControl;
            }
        }

        /// <summary>
        /// Mirror of NextControl for Shift+Tab: it picks the largest TabIndex at or below the
        /// current one. If nothing qualifies, it falls back to the lowest-indexed control.
        /// </summary>
        private IControl PreviousControl
        {
            get
            {
                IControl currentControl = focusForm.activeControl;
                int currentTabIndex = (currentControl == null) ? 0 : currentControl.TabIndex;
                IControl retval = null;
                if (currentTabIndex == Int32.MaxValue)
                {
                    if (currentControl != null && currentControl is FrameworkElement)
                    {
                        if ((retval = NextInParent(currentControl as FrameworkElement, false)) != null)
                        {
                            return retval;
                        }
                    }
                }
                IControl firstControl = null;
                int firstTabIndex = 100000;
                IControl nextControl = null;
                // Starting at -1 lets any non-negative TabIndex become a candidate.
                int nextTabIndex = -1;
                foreach (var control in allControls)
                {
                    if (control.Focusable && control.Visible && control.IsEnabled)
                    {
                        int tabIndex = control.TabIndex;
                        // Unlike NextControl, the else-if means a control that lowers the running
                        // minimum is not also weighed as a previous candidate. For example, with
                        // indices 1, 3 and 5 met in that order and the current control at 5, index
                        // 1 sets the minimum, index 3 becomes the candidate, and 3 is returned.
                        if (tabIndex < firstTabIndex)
                        {
                            firstTabIndex = tabIndex;
                            firstControl = control;
                        }
                        else if (tabIndex <= currentTabIndex && tabIndex > nextTabIndex && control != currentControl)
                        {
                            nextTabIndex = tabIndex;
                            nextControl = control;
                        }
                    }
                }
                if (nextControl != null)
                {
                    return nextControl;
                }
                return firstControl;
            }
        }

        public bool Resizable
        {
            get { return resizable; }
            set
            {
                resizable = value;
                SetResizeMode();
            }
        }

        public int ToolBarSize { get; set; }
        public ToolBarPosition ToolBarPosition { get; set; }
        /// <summary>
        /// The getter returns the enum's ToString. The setter parses a '|'-separated list of names,
        /// trims each one and ORs the matching flags together, so "Top | Left" gives Top|Left.
        /// Unknown names are ignored, so a string made only of unknown names leaves the value None.
        /// A null or empty string gives All.
        /// </summary>
        public string DockingOrientation
        {
            get { return _dockingOrientation.ToString(); }
            set
            {
                var docOrientation = DockingOrientationEnum.None;
                if (string.IsNullOrEmpty(value))
                {
                    docOrientation = DockingOrientationEnum.All;
                }
                else
                {
                    var orientationList = value.Split("|".ToCharArray());
                    foreach (var orientationString in orientationList)
                    {
                        switch (orientationString.Trim())
                        {
                            case "Top":
                                docOrientation |= DockingOrientationEnum.Top;
                                break;
                            case "Bottom":
                                docOrientation |= DockingOrientationEnum.Bottom;
                                break;
                            case "Left":
                                docOrientation |= DockingOrientationEnum.Left;
                                break;
                            case "Right":
                                docOrientation |= DockingOrientationEnum.Right;
                                break;
                            case "All":
                                // "All" is assigned rather than ORed, so it replaces any flags
                                // gathered from earlier tokens; later tokens are still ORed onto
                                // it.
                                docOrientation = DockingOrientationEnum.All;
                                break;
                        }
                    }
                }
                _dockingOrientation = docOrientation;
            }
        }

        public bool ShowInTaskbar
        {
            get { return showInTaskbar; }
            set
            {
                showInTaskbar = value;
                
                // The value is pushed to the host only for standard and browser forms. A browser
                // form also tells the desktop to refresh its taskbar entry. Other host types, or
                // no host at all, only keep the field.
                if (containingForm != null)
                {
                    if (containingForm.FormType == ParentFormType.BrowserForm)
                    {
                        (containingForm as BrowserForm).ShowInTaskbar = value;
                        desktop.SetShowInTaskBar(containingForm as BrowserForm);
                    }
                    else if (containingForm.FormType == ParentFormType.StandardForm)
                    {
                        (containingForm as StandardForm).ShowInTaskbar = value;
                    }
                }
            }
        }
        
        public Splitter Splitter
        {
            get { return splitter; }
        }
        public static Page StartupPage
        {
            get { return startupPage; }
            set
            {
                Log("set StartupPage");
                startupPage = value;
                // StartApplication runs only when the assigned page's Content is null. Otherwise
                // the page is stored and the only other effect is a log entry.
                if (startupPage.Content == null)
                {
                    Log("calling StartApplication");
                    StartApplication(startupPage);
                }
                else
                {
                    Log("Startup page has no content");
                }
            }
        }
        public static StandardForm StartupWindow
        {
            get { return startupWindow; }
            set
            {
                startupWindow = value;
                // The window is moved to (-1000, -1000) and kept off the taskbar before the
                // application starts in it.
                startupWindow.Left = -1000;
                startupWindow.Top = -1000;
                startupWindow.ShowInTaskbar = false;
                if (startupWindow.Content == null)
                {
                    StartApplication(startupWindow);
                }
            }
        }

        public string Title
        {
            get { return title; }
            set
            {
                title = value;

                // The title is copied to the host. A browser form also updates the desktop, when
                // one exists. A maximized MDI child that is the active form also refreshes its MDI
                // parent's title.
                if (containingForm != null)
                {
                    containingForm.Title = value;
                    if (desktop != null && containingForm.FormType == ParentFormType.BrowserForm)
                    {
                        desktop.UpdateTitle(containingForm as BrowserForm);
                    }
                    if (containingForm.FormType == ParentFormType.MdiChildForm && WindowState == FormWindowState.Maximized && this == ActiveForm)
                    {
                        UpdateMDIParentTitle();
                    }
                }
            }
        }

        internal ActiproSoftware.Windows.Controls.Docking.Direction ToolBarDirection
        {
            get
            {
                // Bottom, Left and Right map to the docking direction of the same name. Top, and
                // any other value, map to Top.
                switch (this.ToolBarPosition)
                {
                    case ToolBarPosition.Bottom:
                        return ActiproSoftware.Windows.Controls.Docking.Direction.Bottom;
                    case ToolBarPosition.Left:
                        return ActiproSoftware.Windows.Controls.Docking.Direction.Left;
                    case ToolBarPosition.Right:
                        return ActiproSoftware.Windows.Controls.Docking.Direction.Right;
                    default:
                        return ActiproSoftware.Windows.Controls.Docking.Direction.Top;
                }
            }
        }

        public bool ToolBarVisible
        {
            get { return toolbarVisible; }
            set
            {
                toolbarVisible = value;
                if (toolbar != null)
                {
                    // A toolbar inside a LayoutGrid is shown or hidden through the grid's
                    // SetElementVisibility; otherwise its Visibility property is set directly.
                    if (toolbar.Parent is LayoutGrid)
                    {
                        var panel = toolbar.Parent as LayoutGrid;
                        panel.SetElementVisibility(toolbar, value ? Visibility.Visible : Visibility.Collapsed);
                    }
                    else
                    {
                        toolbar.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
                    }
                }
                // Rearrange runs only once the form is loaded; before that, only the stored flag
                // and the toolbar's visibility change.
                if (loaded)
                {
                    Rearrange();
                }
            }
        }

        public static bool StatusBarsVisible
        {
            get { return statusBarsVisible; }
            set
            {
                statusBarsVisible = value;
                // Applies the new value to every open form. A form whose AccessoriesEnabled is
                // false is always hidden, whatever the value.
                foreach (var form in openForms)
                {
                    form.StatusBarVisible = form.AccessoriesEnabled ? value : false;
                }
            }
        }
        public bool StatusBarVisible
        {
            get { return hasStatusBar; }
            set
            {
                var visibility = value ? Visibility.Visible : Visibility.Collapsed;
                hasStatusBar = value;
                // Turning the bar on creates it first, through InitializeStatusBar, if it does not
                // exist yet.
                if (value)
                {
                    InitializeStatusBar();
                }
                if (statusBar != null)
                {
                    // When the status bar sits in a LayoutGrid, its visibility is set through the
                    // form's parent grid. The grid's own parent is then invalidated for measure,
                    // arrange and render so that the layout is recalculated.
                    if(statusBar.Parent != null && statusBar.Parent is LayoutGrid)
                    {
                        var parent = this.Parent as LayoutGrid;
                        parent.SetElementVisibility(statusBar, visibility);
                        if(parent.Parent != null)
                        {
                            (parent.Parent as UIElement).InvalidateMeasure();
                            (parent.Parent as UIElement).InvalidateArrange();
                            (parent.Parent as UIElement).InvalidateVisual();
                        }
                    }
                    else
                    {
                        statusBar.Visibility = visibility;
                    }
                    // Unlike ToolBarVisible, Rearrange runs whenever a status bar exists, whether
                    // or not the form is loaded.
                    Rearrange();
                }
            }
        }

        public UIElementCollection ToolBarChildren
        {
            get
            {
                // Returns the children of the first ToolBar found by Utils.GetAllControls. Without
                // one, a new empty collection is created on every call.
                foreach (var control in Utils.GetAllControls(this))
                {
                    if (control is ToolBar)
                    {
                        return (control as ToolBar).Children;
                    }
                }
                return new UIElementCollection(this, this);
            }
        }

        public bool TopLevel { get; set; }

        private System.Windows.WindowState ToWindowState(FormWindowState state)
        {
            switch (state)
            {
                case FormWindowState.Normal:
                    return System.Windows.WindowState.Normal;
                case FormWindowState.Maximized:
                    return System.Windows.WindowState.Maximized;
                // Minimized and any value not listed map to Minimized.
                case FormWindowState.Minimized:
                default:
                {
                    return System.Windows.WindowState.Minimized;
                }
            }
        }

        public FormWindowState WindowState
        {
            get
            {
                // For an MDI child, the host's AreWindowsMaximized flag takes priority and reports
                // Maximized for every child of that parent.
                if (MdiParent != null)
                {
                    var mdiHost = ((ContentControl) MdiParent.dockSite.Workspace).Content as StandardMdiHost;
                    if (mdiHost.AreWindowsMaximized)
                    {
                        return FormWindowState.Maximized;
                    }
                }
                // Only standard and browser hosts have their window state read. Docking forms, MDI
                // children that are not maximized, and forms with no host report Normal. The
                // stored windowState field is not consulted here.
                var state = (containingForm != null && (containingForm.FormType == ParentFormType.StandardForm || containingForm.FormType == ParentFormType.BrowserForm))
                    ? containingForm.WindowState
                    : System.Windows.WindowState.Normal;
                switch (state)
                {
                    case System.Windows.WindowState.Normal:
                        return FormWindowState.Normal;
                    case System.Windows.WindowState.Maximized:
                        return FormWindowState.Maximized;
                    case System.Windows.WindowState.Minimized:
                    default:
                        return FormWindowState.Minimized;
                }
            }
            set
            {
                // The field is stored before the host is touched; CenterToParent reads it from an
                // owner form.
                windowState = value;
                if (containingForm != null)
                {
                    switch (containingForm.FormType)
                    {
                        case ParentFormType.DockingForm:
                            break;
                        case ParentFormType.StandardForm:
                            containingForm.WindowState = ToWindowState(value);
                            break;
                        case ParentFormType.BrowserForm:
                            containingForm.WindowState = ToWindowState(value);
                            desktop.AdjustWindowSize(containingForm as BrowserForm);
                            break;
                        // An MDI child changes state only while it is the ActiveForm. Normal and
                        // Maximized toggle the flag on the shared StandardMdiHost, while Minimized
                        // and other values send the Minimize window command to this child's host.
                        case ParentFormType.MdiChildForm:
                            if (this == ActiveForm)
                            {
                                var mdiHost = ((ContentControl) MdiParent.dockSite.Workspace).Content as StandardMdiHost;
                                switch (value)
                                {
                                    case FormWindowState.Normal:
                                        mdiHost.AreWindowsMaximized = false;
                                        break;
                                    case FormWindowState.Maximized:
                                        mdiHost.AreWindowsMaximized = true;
                                        break;
                                    case FormWindowState.Minimized:
                                    default:
                                        WindowCommands.Minimize.Execute(null, containingForm as MdiChildForm);
                                        break;
                                }
                                UpdateMDIParentTitle();
                            }
                            break;
                    }
                }
            }
        }

        public double WindowHeight
        {
            get
            {
                // The height is read from the host according to its type: the outer window for
                // standard and browser forms, the StandardMdiHeight for MDI children, and the
                // content's actual height otherwise. With no host, the form's own Height is used.
                if (containingForm != null)
                {
                    switch (containingForm.FormType)
                    {
                        case ParentFormType.BrowserForm:
                        case ParentFormType.StandardForm:
                            return Utils.GetHeight(containingForm as FrameworkElement);
                        case ParentFormType.MdiChildForm:
                            return (containingForm as MdiChildForm).StandardMdiHeight;
                        default:
                            return containingForm.FormContent.ActualHeight;
                    }
                }
                return Height;
            }
            set
            {
                // An MDI child stores the value in StandardMdiHeight. Any other host, docking
                // forms included, has its Height set. With no host, the form's own Height is set.
                if (containingForm != null)
                {
                    if (containingForm.FormType == ParentFormType.MdiChildForm)
                    {
                        (containingForm as MdiChildForm).StandardMdiHeight = value;
                    }
                    else
                    {
                        containingForm.Height = value;
                    }
                }
                else
                {
                    Height = value;
                }
            }
        }

        public double WindowWidth
        {
            // Same host dispatch as WindowHeight, applied to width.
            get
            {
                if (containingForm != null)
                {
                    switch (containingForm.FormType)
                    {
                        case ParentFormType.BrowserForm:
                        case ParentFormType.StandardForm:
                            return Utils.GetWidth(containingForm as FrameworkElement);
                        case ParentFormType.MdiChildForm:
                            return (containingForm as MdiChildForm).StandardMdiWidth;
                        default:
                            return containingForm.FormContent.ActualWidth;
                    }
                }
                return Width;
            }
            set
            {
                if (containingForm != null)
                {
                    if (containingForm.FormType == ParentFormType.MdiChildForm)
                    {
                        (containingForm as MdiChildForm).StandardMdiWidth = value;
                    }
                    else
                    {
                        containingForm.Width = value;
                    }
                }
                else
                {
                    Width = value;
                }
            }
        }

        public Point WindowPosition
        {
            get
            {
                // Reports and sets the scroll offset of the scroller. Without autoScroll the
                // getter returns (0, 0) and the setter ignores the value.
                if (!autoScroll)
                {
                    return new Point(0, 0);
                }
                else
                {
                    return new Point(scroller.HorizontalOffset, scroller.VerticalOffset);
                }
            }
            set
            {
                if (autoScroll)
                {
                    scroller.ScrollToHorizontalOffset(value.X);
                    scroller.ScrollToVerticalOffset(value.Y);
                }
            }
        }

        public void Activate()
        {
            // First activation lays the form out and, when an MdiParent is set, wraps it once in
            // an MdiChildForm; mdiChildConfigured stops a second wrapper from being made if IsOpen
            // is later reset.
            if (!IsOpen)
            {
                ConfigureFormLayout();
                if (MdiParent != null && !mdiChildConfigured)
                {
                    containingForm = new MdiChildForm(this);
                    containingForm.Initialize(this);
                    mdiChildConfigured = true;
                }
                IsOpen = true;
            }
            var ea = new EventArgs();

            var cea = new CancelEventArgs();
            // The form that currently holds focus is deactivated: label editing stops, Deactivate
            // is raised, and its active control gets Leave and LostFocus. This also runs when that
            // form is this one, so reactivating the focused form deactivates it first.
            if (focusForm != null)
            {
                LabelEditor.StopEditing();
                focusForm.OnDeactivate(ea);
                if (focusForm.activeControl != null)
                {
                    focusForm.activeControl.OnLeave(ea);
                    focusForm.activeControl.OnLostFocus(ea);
                    focusForm.activeControl.Focused = false;
                }
                focusForm.Focused = false;
            }
            if (!cea.Cancel)
            {
                ConfigureMdiParentMenu();
                OnActivated(ea);
                MarkActivated();
                // From here on, the static ActiveForm and focusForm point to this form. The MDI
                // host selects this child's window, and focus returns to the control that was last
                // active on this form.
                ActiveForm = this;
                focusForm = this;
                if (MdiParent != null)
                {
                    var mdiHost = ((ContentControl) MdiParent.dockSite.Workspace).Content as StandardMdiHost;
                    mdiHost.SelectedItem = containingForm;
                }
                if (activeControl != null)
                {
                    DoFocus(activeControl);
                }
                initialFocusSet = true;

                focusForm = this;
                ActiveForm = this;
            }
        }

        public void AddOwnedForm(Form form)
        {
            // The Owner setter adds the form only when it is absent, so no duplicate entry
            // results. The setter also removes the form from any previous owner's list.
            ownedForms.Add(form);
            form.Owner = this;
        }

        public void BeginInvoke(Delegate del)
        {
            // Queues the delegate on this form's Dispatcher with no arguments and returns without
            // waiting for it to run.
            Dispatcher.BeginInvoke(del, new Object[] {});
        }

        private ParentFormType GetFormType()
        {
            if (containingForm == null)
            {
                return ParentFormType.None;
            }
            return containingForm.FormType;
        }

        /// <summary>
        /// Static variant that also accepts a null form, returning None for it as well as for a
        /// form with no host.
        /// </summary>
        private static ParentFormType GetParentFormType(Form form)
        {
            if ((form == null) || (form.containingForm == null))
            {
                return ParentFormType.None;
            }
            return form.containingForm.FormType;
        }

        public void CenterToParent()
        {
            var formType = GetParentFormType(this);
            var ownerFormType = GetParentFormType(owner);
            // If the owner's stored windowState is Maximized in a standard window, the form is
            // centred on the screen instead. This uses the last value assigned through the setter,
            // not the live state of the window.
            if (owner != null && owner.windowState == FormWindowState.Maximized && ownerFormType == ParentFormType.StandardForm)
            {
                CenterToScreen();
            }
            else
            {
                // An MDI child is centred within its MdiParent's host. A form owned by an MDI
                // child is centred within that owner's MDI parent. Combinations not matched by any
                // branch leave the position unchanged.
                if (formType == ParentFormType.MdiChildForm)
                {
                    if (MdiParent != null)
                    {
                        var width = containingForm.ActualWidth;
                        var height = containingForm.ActualHeight;
                        containingForm.SetPosition((MdiParent.containingForm.ActualWidth - width) / 2, (MdiParent.containingForm.ActualHeight - height) / 2);
                    }
                }
                else if (ownerFormType == ParentFormType.MdiChildForm)
                {
                    if (owner.MdiParent != null)
                    {
                        var width = containingForm.ActualWidth;
                        var height = containingForm.ActualHeight;
                        containingForm.SetPosition((owner.MdiParent.containingForm.ActualWidth - width) / 2, (owner.MdiParent.containingForm.ActualHeight - height) / 2);
                    }
                }
                else if (formType == ParentFormType.StandardForm && ownerFormType == ParentFormType.StandardForm)
                {
                    // The centre is measured from the owner's screen position. For example, an
                    // owner at ScreenLeft 100 and Width 800 has centre X 500, so a 300-wide child
                    // is placed at left 350. Both coordinates are clamped at 0.
                    double parentCentreX = ((StandardForm)Owner.containingForm).ScreenLeft + Owner.containingForm.Width / 2;
                    double parentCentreY = ((StandardForm)Owner.containingForm).ScreenTop + Owner.containingForm.Height / 2;

                    // Width and Height are used when the actual size is NaN.
                    double width = double.IsNaN(containingForm.ActualWidth) ? containingForm.Width : containingForm.ActualWidth;
                    double height = double.IsNaN(containingForm.ActualHeight) ? containingForm.Height : containingForm.ActualHeight;
                    containingForm.SetPosition(Math.Max(0, parentCentreX - width / 2), Math.Max(0, parentCentreY - height / 2));
                }
            }
        }

        public void CenterToScreen()
        {
            if (containingForm != null)
            {
                if (containingForm.FormType == ParentFormType.StandardForm)
                {
                    int xpos = (int)containingForm.Left;
                    int ypos = (int)containingForm.Top;
                    // When the host sits at (-2000, -2000), the reference point is taken from the
                    // active form's host, or else from this host's ScreenLeft and ScreenTop.
                    if (xpos == -2000 && ypos == -2000)
                    {
                        if (ActiveForm != null)
                        {
                            xpos = (int)ActiveForm.containingForm.Left;
                            ypos = (int)ActiveForm.containingForm.Top;
                        }
                        else
                        {
                            xpos = (int)((StandardForm)containingForm).ScreenLeft;
                            ypos = (int)((StandardForm)containingForm).ScreenTop;
                        }
                    }
                    double width = double.IsNaN(containingForm.ActualWidth) ? containingForm.Width : containingForm.ActualWidth;
                    double height = double.IsNaN(containingForm.ActualHeight) ? containingForm.Height : containingForm.ActualHeight;
                    var centre = new System.Drawing.Point((int) (xpos + width / 2), (int) (ypos + height / 2));
                    // Screen.FromPoint picks the monitor that contains the window's centre, and
                    // the window is centred in that monitor's Bounds. For example, with Bounds X
                    // 1920 and Width 1920, an 800-wide window gets left 1920 + 560 = 2480.
                    System.Drawing.Rectangle workingArea = System.Windows.Forms.Screen.FromPoint(centre).Bounds;
                    containingForm.SetPosition(Math.Max(0, workingArea.X + (workingArea.Width - width) / 2), Math.Max(0, workingArea.Y + (workingArea.Height - height) / 2));
                }
                else if (containingForm.FormType == ParentFormType.BrowserForm)
                {
                    double width = containingForm.ActualWidth;
                    double height = containingForm.ActualHeight;
                    // A browser form is centred within the desktop, clamped at 0. Both the host's
                    // Top and Left and its Canvas.Top and Canvas.Left are set.
                    containingForm.Top = Math.Max(0, (desktop.ActualHeight - height) / 2);
                    containingForm.Left = Math.Max(0, (desktop.ActualWidth - width) / 2);
                    Canvas.SetTop(containingForm as BrowserForm, containingForm.Top);
                    Canvas.SetLeft(containingForm as BrowserForm, containingForm.Left);
                }
                else if(containingForm.FormType == ParentFormType.MdiChildForm)
                {
                    // An MDI child is centred within the MdiParent's dockSite with no clamping, so
                    // a child larger than the dock site gets negative offsets.
                    if (MdiParent != null)
                    {
                        var width = containingForm.ActualWidth;
                        var height = containingForm.ActualHeight;
                        (containingForm as MdiChildForm).StandardMdiTop = (MdiParent.dockSite.ActualHeight - height) / 2;
                        (containingForm as MdiChildForm).StandardMdiLeft = (MdiParent.dockSite.ActualWidth - width) / 2;
                    }
                }
            }
        }

        public bool Contains(IControl control)
        {
            return allControls.Contains(control);
        }

        public void Close()
        {
            // Runs only for an open form that is not already closing. How the form closes depends
            // on the host type.
            if (IsOpen && !IsClosing)
            {
                var formType = GetFormType();
                if (formType == ParentFormType.StandardForm)
                {
                    containingForm.Close();
                }
                else if (formType == ParentFormType.MdiChildForm)
                {
                    containingForm.Close();
                    UpdateMDIParentTitle();
                }
                else if (formType == ParentFormType.DockingForm)
                {
                    containingForm.Close();
                }
                else if (formType == ParentFormType.BrowserForm)
                {
                    // A browser form runs its closed handling and leaves the desktop only when
                    // HandleWindowClosing returns false.
                    if (!HandleWindowClosing())
                    {
                        HandleWindowClosed();
                        desktop.RemoveWindow(containingForm as BrowserForm);
                    }
                }
                else if (IsOpen && TopLevel)
                {
                    // With no host, a top-level form shuts down the whole WPF application, not
                    // only this form.
                    System.Windows.Application.Current.Shutdown();
                }
                else if (Parent is SplitterPanel)
                {
                    HandleWindowClosed();
                    // A form embedded in a SplitterPanel is removed from the enclosing Splitter's
                    // children.
                    var splitter = (this.Parent as SplitterPanel).Parent as Splitter;
                    splitter.Children.Remove (this);
                }
                if (ownedForms.Count > 0)
                {
                    // The loop runs over a copy, so it is unaffected if closing an owned form
                    // changes ownedForms.
                    Form[] forms = ownedForms.ToArray();
                    foreach (Form form in forms)
                    {
                        form.Close();
                    }
                }
                IsOpen = false;
            }
            else if (isEmbedded)
            {
                HandleWindowClosed();
            }
        }

        /// <summary>
        /// Displays an error message with the error icon
        /// </summary>
        internal static void DisplayError(string msg)
        {
            Window window;
            // The message box is owned by the focused form's standard window, or else by its MDI
            // parent's standard window, or else by the application's main window.
            if (GetParentFormType(focusForm) == ParentFormType.StandardForm)
            {
                window = focusForm.containingForm as Window;
            }
            else if (focusForm != null && GetParentFormType(focusForm.MdiParent) == ParentFormType.StandardForm)
            {
                window = focusForm.MdiParent.containingForm as Window;
            }
            else
            {
                window = System.Windows.Application.Current.MainWindow;
            }
            System.Windows.MessageBox.Show(window, msg, "Error", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        public void Finalize()
        {

        }

        private NavigationPane navigatorPage;
        internal NavigationPane NavigatorPage
        {
            get { return navigatorPage; }
            set { navigatorPage = value; }
        }

        protected internal virtual StatusBar CreateStatusBar()
        {
            // Created once and reused. It starts collapsed and 25 units high, and it takes the
            // form's Width, or ActualWidth when Width is NaN.
            if (statusBar == null)
            {
                statusBar = new StatusBar();
                statusBar.Height = 25;
                statusBar.Width = double.IsNaN(Width) ? ActualWidth : Width;
                statusBar.Visibility = Visibility.Collapsed;
            }
            return statusBar;
        }

        public static bool GetMousePosition(out double xpos, out double ypos)
        {
            xpos = -1;
            ypos = -1;
            // Without a startup page, the position is measured against the active form's enclosing
            // Window and offset by that window's Left and Top. It returns false, leaving both
            // outputs at -1, when there is no active form or no Window ancestor.
            if (startupPage == null)
            {
                Window window;
                if (ActiveForm == null)
                {
                    return false;
                }
                if((window = Form.GetAncestorOfType(ActiveForm, typeof (Window)) as Window) == null) {
                    return false;
                }
                var p = Mouse.GetPosition(window);
                xpos = p.X + window.Left;
                ypos = p.Y + window.Top;
            }
            else
            {
                // With a startup page, the position is relative to that page and has no offset.
                var p = Mouse.GetPosition(startupPage);
                xpos = p.X;
                ypos = p.Y;
            }
            return true;
        }

        public void InitializeStatusBar() {
            if(statusBar == null) {
                CreateStatusBar();
            }
            // Sets LayoutGrid's visibility for the status bar to Visible, replacing the collapsed
            // state it is created with.
            LayoutGrid.SetVisibility(statusBar, Visibility.Visible);
        }

        public void LayoutMdi(MdiLayout layout)
        {
            // The layout is stored even when there is no dockSite. Values not listed below are
            // stored but trigger no arrangement.
            mdiLayout = layout;
            if (dockSite != null)
            {
                switch (layout)
                {
                    case MdiLayout.Cascade:
                        dockSite.CascadeDocuments();
                        break;
                    case MdiLayout.TileHorizontal:
                        dockSite.TileDocumentsHorizontally();
                        break;
                    case MdiLayout.TileVertical:
                        dockSite.TileDocumentsVertically();
                        break;
                    case MdiLayout.ArrangeIcons:
                        var mdiHost = ((ContentControl)dockSite.Workspace).Content as StandardMdiHost;
                        mdiHost.ArrangeMinimizedWindows();
                        break;
                }
            }
        }

        public static IControl NumberToIControl(long num) {
            IControl result;
            // Searches open forms in the order of openForms, so the first form that maps the
            // number wins. It returns null when no form maps the number.
            foreach (Form form in openForms) {
                if (form.numberToIControl.TryGetValue(num, out result)) {
                    return result;
                }
            }
            return null;
        }

        public List<Form> OwnedForms {
            get {
                // Returns the live list; changes made through it do not update each form's Owner.
                return ownedForms;
            }
        }

        public List<PropertyOverride> PropertyOverrides {
            get {
                return propertyOverrides;
            }
        }

        public void Print()
        {
            var dialog = new System.Windows.Controls.PrintDialog();
            // Prints only when the user confirms the dialog. The form's visual is printed with
            // Text as the job description.
            if(dialog.ShowDialog() == true)
            {
                dialog.PrintVisual(this, Text);
            }
        }

        /// <summary>
        /// Virtual; the base version returns false for every key.
        /// </summary>
        protected virtual bool ProcessCmdKey(System.Windows.Input.KeyEventArgs arg)
        {
            return false;
        }

        /// <summary>
        /// Virtual; the base version returns false for every key.
        /// </summary>
        protected virtual bool ProcessDialogKey(Keys keyData)
        {
            return false;
        }

        public void ResumeLayout(bool flag)
        {
        }

        public void SetTopLevel(bool value)
        {
            TopLevel = value;
        }

        public bool SetDockTabAt(Form child, int index)
        {
            // Requires an owner, because tabs are added to the owner's dock tab control.
            if (owner == null)
            {
                return false;
            }
            else
            {
                // On first use the owner gets a tab control with tabs along the bottom, hosted in
                // a docking tool window docked at the top.
                if (owner.dockTabControl == null)
                {
                    owner.dockTabControl = new TabControl();
                    owner.dockTabControl.TileToParent = true;
                    owner.dockTabControl.TabStripPlacement = Dock.Bottom;
                    owner.dockTabToolWindow = owner.CreateDockingForm(owner.dockTabControl);
                    owner.ConfigureDocking(owner.dockTabToolWindow, ActiproSoftware.Windows.Controls.Docking.Direction.Top);
                    // The recursive call finds the tab control already created, so it does not
                    // recurse again. It appends this form as the first tab before the child is
                    // added.
                    SetDockTabAt(this, -1);
                }
                child.ClearToolWindow();
                TabPage tabPage = new TabPage();
                SalCanvas holder = new SalCanvas();
                tabPage.Text = child.Text;
                tabPage.Content = holder;
                child.AutoScroll = false;
                // Marking the child embedded means a later Close, once the form is no longer open,
                // still runs its closed handling.
                child.isEmbedded = true;
                child.TileToParent = true;
                holder.Children.Add(child);
                // Index -1, or an index equal to TabCount, appends the tab; a smaller index
                // inserts it. For example, with TabCount 2, indices -1 and 2 append, 0 and 1
                // insert, and 3 returns false without adding the tab page.
                if (index < 0 || index == owner.dockTabControl.TabCount)
                {
                    owner.dockTabControl.TabPages.Add(tabPage);
                    return true;
                }
                else if (index < owner.dockTabControl.TabCount)
                {
                    owner.dockTabControl.TabPages.Insert(index, tabPage);
                    return true;
                }
            }
            return false;
        }

        public DialogResult ShowDialog()
        {
            // Returns whatever DialogResult holds once Open(true) returns.
            Open(true);
            return DialogResult;
        }

        public void SuspendLayout()
        {
        }
        public bool ApplyDockState(string path)
        {
            // Passes the path to the dock site and returns its result.
            return dockSite.ApplyDockState(path);
        }
        public bool WriteDockState(string path)
        {
            // Passes the path to the dock site and returns its result.
            return dockSite.WriteDockState(path);
        }
        public bool ExpandRibbon(bool bExpand) {
            // Returns false, changing nothing, unless the application shows its menu bar as a
            // ribbon and this form has a ribbon.
            if(!Application.MenuBarAsRibbonBar || ribbon == null) {
                return false;
            }

            ribbon.ExpandState = bExpand ? Ribbon.ExpandStateType.Expanded : Ribbon.ExpandStateType.Collapsed;
            return true;
        }

        public bool GetRibbonState(ref SalDecimal state) {
            if(ribbon == null) {
                return false;
            }
            // Writes 2 for expanded and 1 otherwise. Without a ribbon it returns false and leaves
            // state unchanged. Unlike ExpandRibbon, it does not check MenuBarAsRibbonBar.
            if(ribbon.ExpandState == Ribbon.ExpandStateType.Expanded) {
                state = (SalDecimal) 2;
            }
            else {
                state = (SalDecimal) 1;
            }
            return true;
        }

        public void AddChild(IControl ownerControl, Form child) {
            // The active form is captured before any change so that it can be restored at the end.
            var lastForm = Elmerio.TD.Runtime.Wpf.Emulation.Form.ActiveForm;
            if (ownerControl == this)
            {
                if (splitter == null)
                {
                    formCanvas.Children.Add(child);
                }
                else
                {
                    splitter.Children.Add(child);
                }
            }
            else if (ownerControl is PictureBox)
            {
                (ownerControl as PictureBox).AddChild(child);
            }
            else
            {
                // For any other owner, AutoScroll is switched off and the parent chain is walked
                // up to the nearest SalCanvas. If no SalCanvas is found, the child is not added
                // anywhere.
                AutoScroll = false;

                for (FrameworkElement anscestor = ownerControl as FrameworkElement;
                    anscestor != null;
                    anscestor = anscestor.Parent as FrameworkElement)
                {
                    if (anscestor is SalCanvas)
                    {
                        var canvas = anscestor as Canvas;
                        var owner = ownerControl as FrameworkElement;
                        // The child takes ownerControl's own Canvas.Left and Canvas.Top, plus its
                        // explicit Width and Height when these are not NaN, and is then added to
                        // the SalCanvas found.
                        Canvas.SetLeft(child, Canvas.GetLeft(owner));
                        Canvas.SetTop(child, Canvas.GetTop(owner));
                        if (!double.IsNaN(owner.Width))
                        {
                            child.Width = owner.Width;
                        }
                        if (!double.IsNaN(owner.Height))
                        {
                            child.Height = owner.Height;
                        }
                        canvas.Children.Add(child);
                        break;
                    }
                }
            }
            // Pending events are flushed before ActiveForm is restored, so any activation that
            // happens while the child is added and its queued events are processed does not last.
            Utils.FlushEvents();
            if (lastForm != null)
            {
                ActiveForm = lastForm;
            }
        }

        public void AddMdiChildForm(Form form)
        {
            if (IsMdiContainer)
            {
                var mdi = form.containingForm as MdiChildForm;
                // Added to the dock site only when this form is an MDI container, the child's host
                // is an MdiChildForm, and that host has no parent yet, which keeps a window from
                // being added twice.
                if (mdi != null && (mdi.Parent == null))
                {
                    dockSite.AddWindow(mdi);
                }
            }
        }

        public void AddOverwrapChild(ReportHostControl reportHost)
        {
            if (formCanvas != null)
            {
                // Every child of the form canvas is removed, so the report host becomes the
                // canvas's only child.
                formCanvas.Children.Clear();
                formCanvas.Children.Add(reportHost);
                ReportHostControl reportHostPrev = null;
                // Only the first ReportHostControl found in controls is removed and disposed
                // before the new one registers its events and is added to controls.
                foreach (IControl control in controls)
                {
                    if (control is ReportHostControl)
                    {
                        reportHostPrev = control as ReportHostControl;
                        break;
                    }
                }
                if (reportHostPrev != null)
                {
                    this.controls.Remove(reportHostPrev);
                    reportHostPrev.Dispose();
                }

                reportHost.AddEventHandler();
                this.controls.AddControl(reportHost);
            }
        }
    }
}
