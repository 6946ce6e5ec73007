/*
 * Starts the hosted application once the WPF UI has loaded, turns dispatcher exceptions into a
 * halt-or-continue prompt, and implements the Form's control surface. Position, size, show and
 * hide requests are routed to whichever host wraps the form: a standard window, a browser form, an
 * MDI child or a docking window, as reported by GetFormType. The left and top fields cache the
 * last requested coordinates, so later calls can reuse the other axis. ShowInternal and
 * HideInternal both guard on isShown and keep the owner's tool window menu check mark in step. The
 * nested MyDockSite names and sizes the windows added to it, cascades MDI children, tracks
 * floating windows so they can be shifted when the site moves, and forwards close events to the
 * owning Form unless that form's configuringDocking flag is set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using ActiproSoftware.Windows.Controls.Docking;
using ActiproSoftware.Windows.Controls.Docking.Primitives;
using ActiproSoftware.Windows.Controls.Docking.Serialization;
using Telerik.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public partial class Form : UserControl, IControl, IInputElement, IDockingControl, INativeControl
    {
        /// <summary>
        /// Start application logic running - the application's Main (or xMain) procedure is found and executed
        /// </summary>
        /// <param name="obj"></param>
        private static void StartApplication(System.Windows.Threading.DispatcherObject obj)
        {
            // Localization and handler registration run at once; only the application start below
            // is deferred.
            NavigationBar.Localize();
            System.Windows.Application.Current.DispatcherUnhandledException += new System.Windows.Threading.DispatcherUnhandledExceptionEventHandler(Current_DispatcherUnhandledException);

            // Postpone execution until the UI has loaded, so that we
            // can execute UI functions within the script, which will
            // block if executed before the UI has fully loaded!
            obj.Dispatcher.BeginInvoke(new Action(() =>
            {
                // t is the runtime type of the passed object, and its assembly and namespace
                // locate the application's entry type, so obj must be an instance of a type
                // declared in the application's own assembly.
                Type t = obj.GetType();

                // This step runs outside the try block below, so an exception from Assembly.Load
                // or SetValue is not logged here and goes straight to the dispatcher's
                // unhandled-exception handler.
                if (obj is System.Windows.Controls.Page)
                {
                    // If we are dealing with page then we turn remote
                    // connections on by reflecting in the
                    // SalConnection class in any assembly that we
                    // are referencing

                    foreach (AssemblyName reference in t.Assembly.GetReferencedAssemblies())
                    {
                        Assembly referenceAssembly = Assembly.Load(reference);
                        // The type is looked up by its full name in every referenced assembly; the
                        // property is set on each assembly that contains it.
                        Type salConnectionType = referenceAssembly.GetType("Elmerio.TD.Runtime.Database.SalConnection");

                        if (salConnectionType != null)
                        {
                            // The property is static, so SetValue gets null as its target object.
                            PropertyInfo p = salConnectionType.GetProperty("CanUseRemoteConnections",
                                BindingFlags.Static | BindingFlags.Public);
                            p.SetValue(null, true, null);
                        }
                    }
                }

                // Find program runtime namespace  types

                var app = t.Assembly.GetType(t.Namespace + ".SAL$App");
                MethodInfo mainMethod = null;
                // NonPublic is included so that a private static entry point is found as well as a
                // public one.
                BindingFlags flags = BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

                // The entry point is always given a non-null string array as its single argument;
                // with no command line it receives an empty array.
                if (Application.CommandArgs == null)
                    Application.CommandArgs = new string[] { };

                try
                {
                    // Main is tried before xMain, and each branch returns after its invoke, so
                    // xMain never runs when Main exists. When the entry type is missing, or has
                    // neither method, nothing runs and nothing is logged.
                    if (app != null)
                    {
                        if ((mainMethod = app.GetMethod("Main", flags)) != null)
                        {
                            Log("StartApplication before invoke1");
                            // MethodInfo.Invoke wraps any exception thrown by the entry point in a
                            // TargetInvocationException; Current_DispatcherUnhandledException
                            // unwraps it again.
                            mainMethod.Invoke(null, new object[] { Application.CommandArgs });
                            return;
                        }
                    }
                    if (app != null)
                    {
                        if ((mainMethod = app.GetMethod("xMain", flags)) != null)
                        {
                            Log("StartApplication before invoke2");
                            mainMethod.Invoke(null, new object[] { Application.CommandArgs });
                            return;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Log("StartApplication got exception");
                    Log(ex.Message);
                    Log(ex.StackTrace);
                    // A bare throw keeps the original stack trace; because this lambda runs on the
                    // dispatcher, the rethrown exception reaches
                    // Current_DispatcherUnhandledException.
                    throw;
                }
            }), System.Windows.Threading.DispatcherPriority.Loaded);
        }

        /// <summary>
        /// Decides which dispatcher exceptions are silently swallowed and which produce a Yes/No
        /// prompt. Whatever path is taken, the exception is marked handled, so the dispatcher keeps
        /// running unless the user chooses to halt.
        /// </summary>
        private static void Current_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            // The match is on the type that declared the method that threw. Only exceptions raised
            // directly inside these two framework types are suppressed, not ones that merely pass
            // through them.
            if (e.Exception.TargetSite.DeclaringType.FullName == "MS.Internal.Documents.UndoManager")
            {
                e.Handled = true;
                return;
            }

            if (e.Exception.TargetSite.DeclaringType.FullName == "System.Windows.Media.Visual")
            {
                e.Handled = true;
                return;
            }

            // handlingDispatchErr is static. While a prompt is open, any further exception, such
            // as one raised inside the message box's message loop, skips this block and is
            // swallowed by the final e.Handled = true.
            if (!handlingDispatchErr)
            {
                handlingDispatchErr = true;
                Exception ex = e.Exception;
                // Reflection calls can nest wrappers. An entry point reached through two Invoke
                // calls yields two TargetInvocationException layers, and the loop peels down to
                // the innermost cause.
                while (ex is TargetInvocationException)
                {
                    ex = ex.InnerException;
                }

                // Errors whose message mentions BeginEdit() are dropped without a prompt. The flag
                // is reset here because this branch returns before the prompt logic.
                if (ex.Message.IndexOf("BeginEdit()") != -1)
                {
                    handlingDispatchErr = false;
                    e.Handled = true;
                    return;
                }

                string elmerioDebugEnv = System.Environment.GetEnvironmentVariable("ElmerioTDRuntimeDebug");
                // Setting ElmerioTDRuntimeDebug to any non-empty value turns on the file log and
                // the debugger break.
                if (!String.IsNullOrEmpty(elmerioDebugEnv))
                {

                    // Log to file anyway - so we can see when using remote debugging
                    try
                    {
                        // The StreamWriter(string) constructor overwrites an existing file, so the
                        // log only ever holds the latest exception.
                        using (StreamWriter sw = new StreamWriter("c:\\unifylog.txt"))
                        {
                            sw.WriteLine("Unhandled exception in application");
                            sw.WriteLine(ex.Message);
                            sw.WriteLine(ex.StackTrace);
                            sw.Flush();
                        }
                        // After the break, the process exits with code 0 when no debugger is
                        // attached, so the prompt below is never shown. Any failure in this block,
                        // such as an unwritable log file, is swallowed and the prompt still
                        // appears.
                        System.Diagnostics.Debugger.Break();
                        if (!System.Diagnostics.Debugger.IsAttached)
                        {
                            System.Environment.Exit(0);
                        }
                    }
                    catch
                    {
                    }
                }

                string msg = ex.Message;
                msg += "\n" + ex.StackTrace;
                // The prompt shows the message followed by the stack trace, then asks whether to
                // halt.
                MessageBoxResult ret = System.Windows.MessageBox.Show(msg + "\n\nHalt Application?", "SQL Windows - Unhandled Error", MessageBoxButton.YesNo, MessageBoxImage.Stop);
                if (ret == MessageBoxResult.Yes)
                {
                    // Yes shuts down with exit code -1. The flag stays set, so exceptions raised
                    // during shutdown are swallowed without further prompts.
                    System.Windows.Application.Current.Shutdown(-1);
                }
                else
                {
                    // No clears the flag, so the next unhandled exception prompts again.
                    handlingDispatchErr = false;
                }
            }
            e.Handled = true;
        }

        /// <summary>
        /// Recomputes the MDI parent's caption. Nothing happens when this form has no MDI parent.
        /// The parent's workspace content must be a StandardMdiHost.
        /// </summary>
        internal void UpdateMDIParentTitle()
        {
            Form p = MdiParent;

            if (p != null)
            {
                StandardMdiHost formsPanel = (p.dockSite.Workspace as ContentControl).Content as StandardMdiHost;
                string temp = p.Title ?? string.Empty;

                // The child's title is appended only while MDI windows are maximized. Example:
                // parent "Orders", child "Customer", maximized gives "Orders - [Customer]"; when
                // not maximized it stays "Orders".
                if (formsPanel.AreWindowsMaximized && !string.IsNullOrEmpty(Title))
                {
                    temp += " - [" + Title + "]";
                }

                ParentFormType ftype = Form.GetParentFormType(p);
                if (ftype == ParentFormType.StandardForm || ftype == ParentFormType.BrowserForm)
                {
                    // The title is written only for standard or browser parent forms, and only
                    // when it actually changed, which avoids redundant Title assignments.
                    if (temp != p.containingForm.Title)
                    {
                        p.containingForm.Title = temp;
                    }
                }
            }
        }

        /// <summary>
        /// The requested coordinates are cached first, so the Left and Top getters return them
        /// whatever host is used. The checks run in a fixed order, and each matching branch
        /// returns.
        /// </summary>
        public void SetPosition(double left, double top)
        {
            this.left = left;
            this.top = top;
            if (GetFormType() == ParentFormType.StandardForm)
            {
                containingForm.SetPosition(left, top);
                return;
            }
            if (GetFormType() == ParentFormType.BrowserForm)
            {
                Canvas.SetLeft(containingForm as BrowserForm, left);
                Canvas.SetTop(containingForm as BrowserForm, top);
                return;
            }

            // An MDI child with no MdiParent falls through the remaining checks to the Canvas
            // positioning at the end.
            if (GetFormType() == ParentFormType.MdiChildForm && MdiParent != null)
            {
                containingForm.SetPosition(left, top);
                return;
            }

            // A docking form in Document state is floated at the point instead of being moved.
            // Docked tool windows fall through and position this form on its Canvas parent, which
            // only takes effect when that parent is a Canvas.
            if (GetFormType() == ParentFormType.DockingForm
                && ((DockingForm)containingForm).State == DockingWindowState.Document)
            {
                ((DockingForm)containingForm).Float(new Point(left, top));
                return;
            }

            Canvas.SetLeft(this, left);
            Canvas.SetTop(this, top);
        }

        /// <summary>
        /// Applies a size to whichever host wraps the form. Unlike SetPosition, nothing is cached.
        /// Once a branch other than the docking one has handled the request it returns, so the
        /// final else covers every remaining form type.
        /// </summary>
        protected void SetSize(double width, double height)
        {
            if (GetFormType() == ParentFormType.StandardForm)
            {
                containingForm.Width = width;
                containingForm.Height = height;
                return;
            }
            if (GetFormType() == ParentFormType.BrowserForm)
            {
                containingForm.Width = width;
                containingForm.Height = height;
                return;
            }
            // MDI children are sized through StandardMdiWidth and StandardMdiHeight rather than
            // Width and Height.
            if (GetFormType() == ParentFormType.MdiChildForm)
            {
                (containingForm as MdiChildForm).StandardMdiWidth = width;
                (containingForm as MdiChildForm).StandardMdiHeight = height;
                return;
            }
            if (GetFormType() == ParentFormType.DockingForm)
            {
                if (!isCompletelyOpen || ((DockingForm)containingForm).State == DockingWindowState.Document)
                {
                    // if form closed or floating, specify default floating-window size
                    Point? location = ((DockingForm)containingForm).RaftingLocation;
                    // When a previous floating location is known the form floats there with the
                    // new size; otherwise only the size is given.
                    if (location.HasValue)
                    {
                        ((DockingForm)containingForm).Float(location.Value, new Size(width, height));
                    }
                    else
                    {
                        ((DockingForm)containingForm).Float(new Size(width, height));
                    }
                }
                else
                {
                    // apply new size
                    // (account for toolwindow padding - borders, etc.)
                    var orient = (containingForm as DockingForm).GetDirectionRelativeToWorkspace();
                    // A tool window that has no direction relative to the workspace keeps its
                    // current size.
                    if (orient != ActiproSoftware.Windows.Controls.Docking.Direction.None)
                    {
                        // The requested content size is padded for the tool window chrome: 4 wide
                        // and 38 high. Example: 300 x 200 becomes 304 x 238, the same padding
                        // MyDockSite.AddWindow uses.
                        var borderSize = new Size(width + 4.0, height + 38.0);
                        DockSite.SetControlSize(containingForm as DockingForm, borderSize);

                        // reset size and position of toolwindow
                        (containingForm as DockingForm).Dock((containingForm as DockingForm).DockSite, orient);
                    }
                }
            }
            else
            {
                Width = width;
                Height = height;
            }
        }

        /// <summary>
        /// The flag is recorded first, then the visibility is applied to the native controls under
        /// formCanvas.
        /// </summary>
        public void SetNativeControlVisible(bool visible)
        {
            AreNativeControlsVisible = visible;
            Utils.SetNativeControlVisibility(formCanvas, visible);
        }

        public bool AreNativeControlsVisible { get; set; }
        public bool FontUnderline { get; set; }
        public bool FontStrikethrough { get; set; }

        /// <summary>
        /// The explicit interface property maps IControl.ToolTip onto the WPF ToolTip property.
        /// </summary>
        object IControl.ToolTip
        {
            get
            {
                return this.ToolTip;
            }
            set
            {
                this.ToolTip = value;
            }
        }

        #region Control Methods
        [Browsable(false)]
        public double Bottom
        {
            get
            {
                return Utils.GetBottom(this);
            }
            set
            {
                Utils.SetBottom(this, value);
            }
        }

        [Browsable(false)]
        public ControlList Controls
        {
            get { return controls; }
        }

        /// <summary>
        /// A stored non-empty color wins. Color.Empty, the default, defers to the color read from
        /// the element, and assigning Color.Empty clears the override.
        /// </summary>
        [Browsable(false)]
        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color BackColor
        {
            get
            {
                if (!backColor.IsEmpty)
                {
                    return backColor;
                }
                return Utils.GetBackColor(this);
            }
            set
            {
                backColor = value;
                Utils.SetBackColor(this, value);
            }
        }

        [Browsable(false)]
        public bool Enabled
        {
            get
            {
                return Utils.GetEnabled(this);
            }
            set
            {
                Utils.SetEnabled(this, value);
            }
        }

        [Browsable(false)]
        public bool Focused { get; set; }

        [Browsable(false)]
        public System.Drawing.Font Font
        {
            get
            {
                return Utils.GetFont(this);
            }
            set
            {
                Utils.SetFont(this, value);
            }
        }

        [Browsable(false)]
        [TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color ForeColor
        {
            get
            {
                // This is so that we can set ForeColor to be empty (so that we can defer to the style if
                // it is set)
                if (!foreColor.IsEmpty)
                {
                    return foreColor;
                }
                return Utils.GetForeColor(this);
            }
            set
            {
                foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        public string InternalName { get; set; }

        /// <summary>
        /// Only a standard form, which owns its own window, reports a native handle; every other
        /// host returns IntPtr.Zero. WindowInteropHelper.Handle is itself zero until that window's
        /// source has been created.
        /// </summary>
        [Browsable(false)]
        public IntPtr Handle
        {
            get
            {
                if (GetFormType() == ParentFormType.StandardForm)
                {
                    System.Windows.Interop.WindowInteropHelper h = new WindowInteropHelper(containingForm as StandardForm);
                    return h.Handle;
                }
                return IntPtr.Zero;
            }
        }

        [Browsable(false)]
        public bool IsDisposed { get; set; }

        /// <summary>
        /// The setter caches the value and then routes it like SetPosition does, one axis at a
        /// time.
        /// </summary>
        [Browsable(false)]
        public double Left
        {
            get
            {
                return left;
            }
            set
            {
                left = value;
                if (GetFormType() == ParentFormType.StandardForm)
                {
                    containingForm.Left = value;
                }
                else if (GetFormType() == ParentFormType.BrowserForm)
                {
                    Canvas.SetLeft(containingForm as BrowserForm, value);
                }
                else if (GetFormType() == ParentFormType.MdiChildForm && MdiParent != null)
                {
                    containingForm.Left = value;
                }
                else if (GetFormType() == ParentFormType.DockingForm
                    && ((DockingForm)containingForm).State == DockingWindowState.Document)
                {
                    // if floating, set floating position
                    Point? orig = ((DockingForm)containingForm).RaftingLocation;
                    ((DockingForm)containingForm).Float(new Point(value, orig.HasValue ? orig.Value.Y : top));
                }
                else
                {
                    Canvas.SetLeft(this, value);
                }
            }
        }

        [Browsable(false)]
        public IControl ParentControl
        {
            get
            {
                return Utils.GetParentControl(this);
            }
            set
            {
                Utils.SetParentControl(this, value);
            }
        }

        [Browsable(false)]
        public Form ParentForm
        {
            get
            {
                return this.FindForm();
            }
        }

        [Browsable(false)]
        public double Right
        {
            get
            {
                return Utils.GetRight(this);
            }
            set
            {
                Utils.SetRight(this, value);
            }
        }

        [Browsable(false)]
        public System.Windows.Size Size
        {
            get
            {
                return Utils.GetSize(this);
            }
            set
            {
                Utils.SetSize(this, value);
            }
        }

        [Browsable(false)]
        public bool TabStop
        {
            get
            {
                return Utils.GetTabStop(this);
            }
            set
            {
                Utils.SetTabStop(this, value);
            }
        }

        [Browsable(false)]
        public virtual string Text
        {
            get
            {
                return Utils.GetText(this);
            }
            set
            {
                Utils.SetText(this, value);
            }
        }

        /// <summary>
        /// Mirrors Left for the vertical axis, taking the horizontal coordinate from
        /// RaftingLocation or the cached left.
        /// </summary>
        [Browsable(false)]
        public double Top
        {
            get
            {
                return top;
            }
            set
            {
                top = value;
                if (GetFormType() == ParentFormType.StandardForm)
                {
                    containingForm.Top = value;
                }
                else if (GetFormType() == ParentFormType.BrowserForm)
                {
                    Canvas.SetTop(containingForm as BrowserForm, value);
                }
                else if (GetFormType() == ParentFormType.MdiChildForm && MdiParent != null)
                {
                    containingForm.Top = value;
                }
                else if (GetFormType() == ParentFormType.DockingForm
                    && ((DockingForm)containingForm).State == DockingWindowState.Document)
                {
                    // if floating, set floating position
                    Point? orig = ((DockingForm)containingForm).RaftingLocation;
                    ((DockingForm)containingForm).Float(new Point(orig.HasValue ? orig.Value.X : left, value));
                }
                else
                {
                    Canvas.SetTop(this, value);
                }
            }
        }

        [Browsable(false)]
        public bool Visible
        {
            get
            {
                return Utils.GetVisible(this);
            }
            set
            {
                Utils.SetVisible(this, value);
            }
        }

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, DragDropEffects effects)
        {
            DragDrop.DoDragDrop(this, value, effects);
        }

        /// <summary>
        /// Only sets IsDisposed; the form is not closed or detached.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        /// <summary>
        /// Hide closes the form through Close, unlike HideInternal, which only hides it according
        /// to its host.
        /// </summary>
        public void Hide()
        {
            Close();
        }

        /// <summary>
        /// Used internally by ShowWindow statement, which concerns itself with
        /// only docked/child/pseudo-modal forms.
        /// 
        /// Forms shown/hidden via this method do not obey shell API rules.
        /// </summary>
        internal void HideInternal()
        {
            // The isShown guard makes repeated calls no-ops. The fill-docked and modal cases are
            // tested before the host type, so a modal standard form is moved off screen rather
            // than hidden.
            if (isShown)
            {
                isShown = false;

                if (dockStyle == DockStyle.Fill)
                {
                    ClearParent();
                }
                else if (IsModal)
                {
                    if (containingForm != null)
                    {
                        containingForm.MoveOffScreen();
                    }
                }
                else if (GetFormType() == ParentFormType.StandardForm)
                {
                    (containingForm as StandardForm).Visibility = Visibility.Hidden;
                }
                else if (GetFormType() == ParentFormType.MdiChildForm)
                {
                    // configuringDocking is set around Close, so MyDockSite.OnWindowClosing and
                    // OnWindowClosed skip this form's closing and closed handlers during an
                    // internal hide.
                    configuringDocking = true;
                    (containingForm as MdiChildForm).Close();
                    configuringDocking = false;
                }
                else if (GetFormType() == ParentFormType.BrowserForm)
                {
                    (containingForm as BrowserForm).Visibility = Visibility.Hidden;
                }
                else if (this.IsEmbedded)
                {
                    this.Visibility = Visibility.Hidden;
                }
                else
                {
                    // Remaining forms are docking tool windows: docking is reconfigured and the
                    // form's entry in the owner's tool window menu is unchecked.
                    ConfigureDocking();
                    SetToolWindowMenuState(false);
                }
            }
        }

        public void Invalidate()
        {
            // Do nothing
        }

        public void Select()
        {
            Utils.Select(this);
        }

        protected void SetStyle(ControlStyles flag, bool value)
        {
            // Do nothing
        }

        public void Refresh()
        {
            // Do nothing
        }

        public void Show()
        {
            Open(false);
        }

        /// <summary>
        /// Used internally by ShowWindow statement, which concerns itself with
        /// only docked/child/pseudo-modal forms.
        /// 
        /// Forms shown/hidden via this method do not obey shell API rules.
        /// </summary>
        internal void ShowInternal()
        {
            // Mirrors HideInternal. The isShown guard makes repeated calls no-ops, and the branch
            // order matches so each hide is undone by the same branch.
            if (!isShown)
            {
                isShown = true;
                if (dockStyle == DockStyle.Fill)
                {
                    ConfigureDocking();
                }
                else if (IsModal)
                {
                    if (containingForm != null)
                    {
                        containingForm.MoveOnScreen();
                    }
                }
                else if (GetFormType() == ParentFormType.StandardForm)
                {
                    (containingForm as StandardForm).Visibility = Visibility.Visible;
                }
                else if (GetFormType() == ParentFormType.MdiChildForm)
                {
                    // HideInternal closes MDI children, so the window is re-added to the host's
                    // items, only if absent to avoid a duplicate, before it is opened again. This
                    // branch uses MdiParent's dock site.
                    StandardMdiHost host = (MdiParent.dockSite.Workspace as ContentControl).Content as StandardMdiHost;
                    if (!host.Items.Contains(containingForm))
                    {
                        host.Items.Add(containingForm);
                    }

                    (containingForm as MdiChildForm).Open();
                }
                else if (GetFormType() == ParentFormType.BrowserForm)
                {
                    (containingForm as BrowserForm).Visibility = Visibility.Visible;
                }
                else if (this.IsEmbedded)
                {
                    this.Visibility = Visibility.Visible;
                }
                else
                {
                    ConfigureDocking();
                    SetToolWindowMenuState(true);
                }
            }
        }

        /// <summary>
        /// Adds this form to the owner's tool window menu only when the owner is an MDI container,
        /// then checks the entry. The same menu becomes the context menu of the workspace and of
        /// the toolbar when there is one.
        /// </summary>
        private void AddToMDIWindowMenu()
        {
            if (owner != null && owner.IsMdiContainer)
            {
                owner.toolWindowMenu.Items.Add(new ToolWindowMenuItem(this));
                SetToolWindowMenuState(true);

                if (owner.toolbar != null)
                {
                    owner.toolbar.ContextMenu = owner.toolWindowMenu;
                }
                owner.workspace.ContextMenu = owner.toolWindowMenu;
            }
        }

        private void RemoveFromToolWindowMenu()
        {
            if (owner != null && owner.IsMdiContainer)
            {
                // The loop breaks right after Remove, because enumeration cannot continue over a
                // collection that has just been modified; only the first entry for this form is
                // removed.
                foreach (ToolWindowMenuItem item in owner.toolWindowMenu.Items)
                {
                    if (item.Form == this)
                    {
                        owner.toolWindowMenu.Items.Remove(item);
                        break;
                    }
                }

                // Once the menu is empty, it is detached from the toolbar and workspace so
                // right-clicking no longer shows an empty menu.
                if (owner.toolWindowMenu.Items.Count == 0)
                {
                    if (owner.toolbar != null)
                    {
                        owner.toolbar.ContextMenu = null;
                    }
                    owner.workspace.ContextMenu = null;
                }
            }
        }

        /// <summary>
        /// Sets the check mark on the first menu entry bound to this form; nothing changes when the
        /// owner is not an MDI container or the form has no entry.
        /// </summary>
        private void SetToolWindowMenuState(bool check)
        {
            if (owner != null && owner.IsMdiContainer)
            {
                foreach (ToolWindowMenuItem item in owner.toolWindowMenu.Items)
                {
                    if (item.Form == this)
                    {
                        item.IsChecked = check;
                        break;
                    }
                }
            }
        }

        public void Update()
        {
            Utils.FlushEvents();
        }

        /// <summary>
        /// The event hooks below are empty virtuals that derived forms override as needed.
        /// </summary>
        public virtual void OnClick(EventArgs e)
        {
            // Do nothing
        }

        public virtual void OnDragDrop(DragEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnDragEnter(DragEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnDragLeave(DragEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnDragOver(DragEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnDragStart(DragEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnGotFocus(EventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnEnter(EventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
        {
            // Do nothing
        }

        public virtual void OnLeave(EventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnLostFocus(EventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnKeyDown(KeyEventArgs args)
        {
            // Do nothing
        }

        public virtual void OnKeyPress(KeyEventArgs args)
        {
            // Do nothing
        }

        public virtual void OnKeyUp(KeyEventArgs args)
        {
            // Do nothing
        }

        public virtual void OnMouseDown(MouseEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnMouseEnter(EventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnMouseMove(MouseEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnMouseUp(MouseEventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnDock(string direction)
        {
            // Do nothing
        }

        public virtual void OnDoDockResize(Size size)
        {
            // Do nothing
        }

        public virtual void OnDoDockResizeNotify(Size size)
        {
            // Do nothing
        }

        public virtual void OnDoubleClick(EventArgs arg)
        {
            // Do nothing
        }

        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
        {
            // Do nothing
        }

        public virtual void OnValidating(CancelEventArgs args)
        {
            // Do nothing
        }

        /// <summary>
        /// Only Button instances have IsDefault toggled. The previous button is cleared before the
        /// new one is set, so at most one button assigned here is the default. Assigning null just
        /// clears the old one; assigning the same button again leaves it the default.
        /// </summary>
        public IButtonControl AcceptButton
        {
            get
            {
                return acceptButton;
            }
            set
            {
                // unset IsDefault for current default button
                if (acceptButton != null && acceptButton is Button)
                {
                    (acceptButton as Button).IsDefault = false;
                }

                acceptButton = value;

                // set IsDefault for new default button
                if (acceptButton != null && acceptButton is Button)
                {
                    (acceptButton as Button).IsDefault = true;
                }
            }
        }

        /// <summary>
        /// Stored only; unlike AcceptButton, no button property is changed.
        /// </summary>
        public IButtonControl CancelButton { get; set; }
        public int TabIndex { get; set; }

        protected virtual void Dispose(bool flag)
        {
            // Do nothing
        }
        #endregion Control Methods

        /// <summary>
        /// Dock site used by forms for tool windows and MDI children. It keeps per-site counters
        /// for window naming and cascading, and a set of the floating windows it created.
        /// </summary>
        internal class MyDockSite : DockSite
        {
            /// <summary>
            /// Static, so a single serializer instance is shared by every dock site for loading and
            /// saving layouts.
            /// </summary>
            static DockSiteLayoutSerializer serializer = new DockSiteLayoutSerializer();

            /// <summary>
            /// nextPosition is the offset at which the next cascaded MDI child is placed. nextId is
            /// a per-site counter that makes window names distinct.
            /// </summary>
            private int nextPosition = 0;
            private int nextId = 0;

            /// <summary>
            /// Holds every floating window this site created until it closes; DockSiteMoved shifts
            /// these windows.
            /// </summary>
            private HashSet<IRaftingWindow> raftingWindows = new HashSet<IRaftingWindow>();

            internal MyDockSite()
                : base()
            {
                this.Margin = new Thickness(0);
            }

            #region Internal Methods
            /// <summary>
            /// The name is the form's Name, or "Window" when the form is null or unnamed, followed
            /// by the pre-incremented counter. Example: form "Tools" added when nextId is 2 gets
            /// "Tools3"; the first window gets suffix 1.
            /// </summary>
            internal void AddWindow(DockingForm window)
            {
                Form f = window.Form;
                window.Name = (f == null || String.IsNullOrEmpty(f.Name) ? "Window" : f.Name) + (++nextId);
                this.ToolWindows.Add(window);
                if (f != null)
                {
                    // The initial docked size is the form's initial size padded by 4 and 38 for
                    // the tool window chrome, the same padding SetSize uses.
                    double width = f.InitialWidth + 4.0;
                    double height = f.InitialHeight + 38.0;
                    Size initialSize = new Size(width, height); // add borders
                    DockSite.SetControlSizeForState(window, initialSize, DockingWindowState.Docked);
                }
            }

            /// <summary>
            /// Adds an MDI child to the workspace's StandardMdiHost and places it. Only the height
            /// gets the 38 title allowance.
            /// </summary>
            internal void AddWindow(MdiChildForm window)
            {
                StandardMdiHost formsPanel = (this.Workspace as ContentControl).Content as StandardMdiHost;

                Form f = window.Form;
                // A window that already has a parent is not added again, which avoids adding it
                // twice to the host's items.
                if (window.Parent == null)
                {
                    formsPanel.Items.Add(window);
                }
                int restore = nextPosition;

                window.StandardMdiWidth = f.InitialWidth;
                window.StandardMdiHeight = f.InitialHeight + 38.0;

                if (f != null && f.AutoScroll)
                {
                    // With AutoScroll, the child is clamped to the site's actual size less a 10
                    // margin, and less 38 more in height. Example: ActualHeight 500 gives a
                    // maximum height of 452.
                    if (window.StandardMdiWidth > this.ActualWidth - 10.0)
                    {
                        window.StandardMdiWidth = this.ActualWidth - 10.0;
                    }

                    if (window.StandardMdiHeight > this.ActualHeight - 10.0 - 38.0)
                    {
                        window.StandardMdiHeight = this.ActualHeight - 10.0 - 38.0;
                    }
                }

                // With a manual start position, the form's own Left and Top are used and the
                // cascade offset is left unchanged.
                if (f.StartPosition == StartPosition.Manual)
                {
                    window.SetPosition(f.Left, f.Top);
                    return;
                }

                // The cascade restarts at 0 when the window would overflow the panel at the
                // current offset. Example: offset 120, width 400, panel width 500 gives 520 > 500,
                // so the window goes to (0, 0).
                if (restore + window.StandardMdiWidth > formsPanel.ActualWidth
                    || restore + window.StandardMdiHeight > formsPanel.ActualHeight)
                {
                    restore = 0;
                }

                // Each cascaded child advances the offset by one title bar height, so the next
                // child appears diagonally below and to the right.
                nextPosition = restore + TITLE_BAR_HEIGHT;
                window.SetPosition(restore, restore);
            }
            #endregion

            /// <summary>
            /// Loads a saved layout from the file; any exception, such as a missing or unreadable
            /// file, yields false instead of propagating.
            /// </summary>
            public bool ApplyDockState(string path)
            {
                try
                {
                    serializer.LoadFromFile(path, this);
                    return true;
                }
                catch
                {
                    return false;
                }
            }

            /// <summary>
            /// Saves the current layout to the file; any exception yields false instead of
            /// propagating.
            /// </summary>
            public bool WriteDockState(string path)
            {
                try
                {
                    serializer.SaveToFile(path, this);
                    return true;
                }
                catch
                {
                    return false;
                }
            }

            /// <summary>
            /// Subtracts the site's movement from each floating window's Canvas offsets. Example:
            /// Top 100 with deltaY 20 becomes 80.
            /// </summary>
            internal void DockSiteMoved(double deltaX, double deltaY)
            {
                foreach (IRaftingWindow window in raftingWindows)
                {
                    UIElement uie = (UIElement)window;
                    double top = Canvas.GetTop(uie);
                    double left = Canvas.GetLeft(uie);
                    Point location = (uie as IRaftingWindow).Location;
                    // A window without an explicit Canvas offset (NaN) starts from its Location
                    // instead.
                    if (Double.IsNaN(top))
                    {
                        Canvas.SetTop(uie, location.Y - deltaY);
                    }
                    else
                    {
                        Canvas.SetTop(uie, top - deltaY);
                    }
                    if (Double.IsNaN(left))
                    {
                        Canvas.SetLeft(uie, location.X - deltaX);
                    }
                    else
                    {
                        Canvas.SetLeft(uie, left - deltaX);
                    }
                }
            }

            /// <summary>
            /// Every floating window created by the base class is subscribed and tracked, and its
            /// Closed handler removes it, so the set holds only open windows.
            /// </summary>
            protected override IRaftingWindow CreateRaftingWindow(RaftingHost raftingHost)
            {
                IRaftingWindow w = base.CreateRaftingWindow(raftingHost);
                w.Closed += new EventHandler(RaftingWindowClosed);
                raftingWindows.Add(w);
                return w;
            }

            private void RaftingWindowClosed(object sender, EventArgs e)
            {
                raftingWindows.Remove(sender as IRaftingWindow);
            }

            /// <summary>
            /// The closing window is mapped to its Form. Unless that form is configuring its own
            /// docking, the form's HandleWindowClosing decides whether to cancel (true cancels) and
            /// the event is marked handled. The base handler runs in every case.
            /// </summary>
            protected override void OnWindowClosing(DockingWindowEventArgs arg)
            {
                Form f = null;
                if (arg.Window is MdiChildForm)
                {
                    f = (arg.Window as MdiChildForm).Form;
                }
                else if (arg.Window is DockingForm)
                {
                    f = (arg.Window as DockingForm).Form;
                }
                if (f != null && !f.configuringDocking)
                {
                    arg.Cancel = f.HandleWindowClosing();
                    arg.Handled = true;
                }
                base.OnWindowClosing(arg);
            }

            /// <summary>
            /// Mirrors OnWindowClosing: the form's closed handler runs only when it is not
            /// configuring docking, and the base handler runs in every case.
            /// </summary>
            protected override void OnWindowClosed(DockingWindowEventArgs arg)
            {
                Form f = null;
                if (arg.Window is MdiChildForm)
                {
                    f = (arg.Window as MdiChildForm).Form;
                }
                else if (arg.Window is DockingForm)
                {
                    f = (arg.Window as DockingForm).Form;
                }
                if (f != null && !f.configuringDocking)
                {
                    f.HandleWindowClosed();
                    arg.Handled = true;
                }
                base.OnWindowClosed(arg);
            }
        }
    }
}
