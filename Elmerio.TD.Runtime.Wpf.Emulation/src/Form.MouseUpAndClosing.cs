/*
 * Turns raw WPF mouse-up, drag and window-close events into the form's own callback set, such as
 * OnClick, OnDoubleClick, OnMouseUp, selection changes and closing hooks. HandlePreviewMouseUp
 * finds the emulated control under the pointer and picks one branch by control type and by the
 * shared mouseMode, which records what the earlier press was. Most branches reset mouseMode to
 * None at the end. Closing runs in two steps: HandleWindowClosing raises OnClosing and reports
 * whether it was cancelled. HandleWindowClosed then tears down toolbars, unlinks the form from its
 * MDI parent or owner, hands activation to the most recently activated remaining form, and removes
 * the form from openForms.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Threading;
using ActiproSoftware.Windows.Controls.Docking;
using ActiproSoftware.Windows.Controls.Docking.Primitives;
using Telerik.Windows.Controls;
using Elmerio.TD.Runtime.Wpf.Emulation.DataGrid;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public partial class Form : UserControl, IControl, IInputElement, IDockingControl, INativeControl
    {
        /// <summary>
        /// Runs in the preview (tunnelling) phase, so it sees every release inside the form before
        /// child controls do. The branches are tried in order, and the first type match wins.
        /// </summary>
        internal void HandlePreviewMouseUp(object sender, System.Windows.Input.MouseButtonEventArgs arg)
        {
            IControl control = GetIControl(arg.OriginalSource);
            TitleBarButton titleBarButton = GetAncestorOfType(arg.OriginalSource, typeof(TitleBarButton)) as TitleBarButton;
            ToolWindowContainer container = GetAncestorOfType(arg.OriginalSource, typeof(ToolWindowContainer)) as ToolWindowContainer;
            // Any release ends a drag, including releases that later hit an early return.
            dragging = false;

            // A release on the close button of a docked tool window is turned into this form's
            // closing sequence instead of a plain click.
            if ((titleBarButton != null) && ("closeButton".Equals(titleBarButton.Name)) && (container != null))
            {
                DockingForm dockingForm = container.SelectedToolWindow as DockingForm;

                // HandleWindowClosing returns true when OnClosing cancelled. So a false result
                // means the close went ahead: the form is hidden rather than closed, and the event
                // is marked handled so later handlers of this routed event skip it. A cancelled
                // close falls through to normal mouse-up processing.
                if ((dockingForm.Form != null)
                    && (dockingForm.Form.HandleWindowClosing() == false))
                {
                    dockingForm.Form.HideInternal();
                    arg.Handled = true;
                    return;
                }
            }

            if (control != null)
            {
                MouseEventArgs mouseArg = new MouseEventArgs(control, arg);
                ComboBoxItem comboBoxItem = GetAncestorOfType(arg.OriginalSource, typeof(ComboBoxItem)) as ComboBoxItem;
                LabelEditor labelEditor = GetAncestorOfType(arg.OriginalSource, typeof(LabelEditor)) as LabelEditor;

                // MDI child forms and embedded forms raise nothing here. They return before
                // mouseMode is reset, so the recorded press state is kept.
                if ((MdiParent != null) || (isEmbedded == true))
                {
                    return;
                }
                else if ((control is Form) && ((control as Form).MdiParent != null))
                {
                    // A release on an MDI child form within TITLE_BAR_HEIGHT of its top edge
                    // counts as a title-bar action and raises nothing.
                    if (arg.GetPosition(control).Y < TITLE_BAR_HEIGHT)
                    {
                        return;
                    }
                }

                if (control is ScrollBar)
                {
                    /** Uneccesary if you are not in the grid and it has ALOT of messages**/
                    /* Grids and arrows will trigger this*/
                    return;
                }
                else if ((control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid) &&
                          mouseMode != MouseMode.DoubleClick &&
                          HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.TextBox)) &&
                          HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.ComboBox)) == false)
                {
                    control.OnMouseUp(mouseArg);
                    mouseMode = MouseMode.None;
                    return;
                }
                else if ((control is DateTimePicker) && ((DateTimePicker)control).IsDropDownOpen)
                {
                    // With the drop-down open, Text is rebuilt from SelectedDate so it matches the
                    // chosen format. A null date gives an empty string; with Long format a date
                    // becomes its long date string, otherwise its short one. The focus-out,
                    // text-changed and focus-in calls then replay what a user edit would raise.
                    DateTimePicker dateTimePicker = (DateTimePicker)control;
                    DateTime? dt = dateTimePicker.SelectedDate;
                    string p = ((dt == null)
                                ? String.Empty
                                : ((dateTimePicker.SelectedDateFormat == System.Windows.Controls.DatePickerFormat.Long)
                                   ? dt.Value.ToLongDateString()
                                   : dt.Value.ToShortDateString()));

                    dateTimePicker.Text = p;
                    dateTimePicker.OnLostFocus(arg);
                    dateTimePicker.OnTextChanged(arg);
                    dateTimePicker.OnGotFocus(arg);
                }
                else if (HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.GridViewColumnHeader)))
                {
                    /******
                     * Sorting is handled by the grid and this messes up the order of
                     * the mouse clicking.
                     * 
                     * Need to stop it.
                     */
                    return;
                }
                else if ((control is ComboBox) && mouseMode == MouseMode.DoubleClick)
                {
                    // A double-click on a combo box raises only OnDoubleClick. None of the
                    // selection callbacks below run.
                    control.OnDoubleClick(arg);
                }
                else if ((comboBoxItem != null) && (control is ComboBox))
                {
                    ComboBox comboBox = control as ComboBox;
                    EventArgs eventArg = new EventArgs();
                    // This must be computed before SelectedItem is assigned, because afterwards
                    // the two are always equal. Re-picking the current item leaves it false, so no
                    // text-changed or key-down is raised.
                    bool raiseTextChanged = (comboBoxItem != comboBox.SelectedItem);

                    comboBox.SelectedItem = comboBoxItem;
                    // Selection is committed and the drop-down is reported closed before any text
                    // change. OnSelectedIndexChanged is raised last and on every pick, even an
                    // unchanged one.
                    comboBox.OnSelectionChangeCommitted(eventArg);
                    comboBox.OnDropDownClosed(eventArg);

                    if (raiseTextChanged && comboBox.IsEditable)
                    {
                        comboBox.OnTextChanged(eventArg);
                        comboBox.RaiseKeyDownEvent(arg);
                    }

                    comboBox.OnSelectedIndexChanged(eventArg);
                }
                else if ((control is TabControl) && GetAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.TabItem)) == null &&
                         GetAncestorOfType(arg.OriginalSource, typeof(ScrollingTabPanel)) == null &&
                         arg.ChangedButton != MouseButton.Right)
                {
                    // A release on a tab control that is outside the tab headers and their
                    // scrolling panel is swallowed, unless it is the right button. So clicks on
                    // tab page background raise nothing.
                    arg.Handled = true;
                }
                else if (control is ComboBox)
                {
                    // None means no press was recorded on this control, for example when the press
                    // started elsewhere. Then neither click nor mouse-up is raised.
                    if (mouseMode != MouseMode.None)
                    {
                        if (arg.ChangedButton == MouseButton.Left)
                        {
                            control.OnClick(arg);
                        }

                        /*
                         * Hack to get MouseClick to cascade for Owner, FlagType, FlashType combo
                         * 
                         */
                        ((ComboBox)control).RaiseClickEvent(arg);
                        // Unlike OnClick, this is raised for any button, after the click event.
                        control.OnMouseUp(mouseArg);
                    }
                }
                else if ((control is ITextControl) || (control is System.Windows.Controls.Primitives.ButtonBase))
                {
                    FrameworkElement element = control as FrameworkElement;
                    // Hit test against the control's own bounds. For a 100 x 20 button, a release
                    // at (105, 10) has X greater than ActualWidth, so nothing is raised; dragging
                    // off a button and releasing cancels the click.
                    Point p = arg.GetPosition(element);

                    if ((p.X >= 0) && (p.Y >= 0) && (p.X <= element.ActualWidth) && (p.Y <= element.ActualHeight))
                    {
                        // Mouse-up is raised when this form is the active form, or when a press
                        // was recorded even if the form is not active.
                        if (focusForm == ActiveForm || (mouseMode != MouseMode.None))
                        {
                            control.OnMouseUp(mouseArg);
                        }

                        // Click handling needs both a recorded press and the left button, so right
                        // and middle releases only produce mouse-up.
                        if (mouseMode != MouseMode.None && arg.ChangedButton == MouseButton.Left)
                        {
                            if (control is CheckBox)
                            {
                                CheckBox checkBox = control as CheckBox;


                                // Deferred at Input priority, so the click runs after the current
                                // input event has finished being processed.
                                Dispatcher.BeginInvoke(new System.Action(() =>
                                {
                                    // primary issue: oncheckedchanged gets called in onclick. but argument events
                                    // can cause onclick to be called again
                                    checkBox.OnClick(arg);
                                    checkBox.OnCheckedChanged(arg);
                                }), System.Windows.Threading.DispatcherPriority.Input);
                            }
                            else if (control is RadioButton)
                            {

                                RadioButton radio = control as RadioButton;
                                // Captured before deferral. OnCheckedChanged then fires only on an
                                // unchecked-to-checked change, so clicking an already checked
                                // radio button raises click alone.
                                bool wasChecked = radio.IsChecked.Value;

                                Dispatcher.BeginInvoke(new System.Action(() =>
                                {
                                    // primary issue: oncheckedchanged gets called in onclick. but argument events
                                    // can cause onclick to be called again
                                    radio.OnClick(arg);

                                    if (!wasChecked)
                                    {
                                        if (radio.IsChecked.Value)
                                        {
                                            radio.OnCheckedChanged(arg);
                                        }
                                    }

                                }), System.Windows.Threading.DispatcherPriority.Input);
                            }
                            else if (mouseMode == MouseMode.DoubleClick)
                            {
                                // Focus is moved after the double-click callback, so handlers run
                                // before the control becomes focused.
                                control.OnDoubleClick(mouseArg);
                                DoFocus(control);
                            }
                            else if (focusForm == ActiveForm && mouseMode == MouseMode.SingleClick)
                            {
                                // Single clicks are raised only while this form is the active
                                // form. A recorded press on an inactive form yields mouse-up but
                                // no click.
                                control.OnClick(arg);

                                if (control is Button)
                                {
                                    // A button with a DialogResult other than None passes it to
                                    // the form, as dialog buttons do. None leaves the form's
                                    // result unchanged.
                                    DialogResult dr = (control as Button).DialogResult;

                                    if (dr != DialogResult.None)
                                    {
                                        this.DialogResult = dr;
                                    }
                                }
                                else if (control is TreeView)
                                {
                                    /**
                                     * In the case of clicking the title of a TreeView Node, we need to 
                                     * figure out if it is ready to edit.  And we need to do this after
                                     * the click event has processed, hench the on mouse up event because
                                     * the MouseDown is handled elsewhere to select the item no
                                     * in the TreeView.
                                     * **/


                                    TreeView tree = (control as TreeView);
                                    // Acts only when the release hits a node that is already
                                    // selected.
                                    TreeNode node = GetAncestorOfType(arg.OriginalSource, typeof(TreeNode)) as TreeNode;

                                    if (node != null && node == tree.SelectedNode)
                                    {
                                        // A release on the expander button or the node image ends
                                        // any edit and does not start one.
                                        if (arg.OriginalSource is System.Windows.Controls.Primitives.ButtonBase || arg.OriginalSource is System.Windows.Controls.Image)
                                        {
                                            // If the arg is is an 'indent button' (for a parent or group node over the expansion arrow),
                                            // the label is not 'clicked'.

                                            // End the edit, if any
                                            node.EndEdit(true);
                                        }
                                        else if (!node.IsEditing && node.Editable && node.ClickedCount > 0)
                                        {
                                            // Editing starts only on a click that follows an
                                            // earlier counted click on the same selected node.
                                            // Starting from ClickedCount 0, the first click only
                                            // raises the count to 1; the next click calls
                                            // BeginEdit.
                                            node.BeginEdit();
                                        }

                                        node.ClickedCount += 1;
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Double-clicking a label editor inside a ListView whose LabelEdit is on
                    // starts in-place editing instead of raising double-click.
                    if (mouseMode == MouseMode.DoubleClick && labelEditor != null && (control as ListView).LabelEdit)
                    {
                        labelEditor.StartEditing();
                    }
                    else if (mouseMode != MouseMode.DoubleClick || !(control is DateTimePicker))
                    {
                        if (mouseMode == MouseMode.DoubleClick)
                        {
                            // Double-clicks on a grid's scroll bar are not reported, because rapid
                            // scroll clicks would otherwise read as a double-click on the grid.
                            if (!(control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid) ||
                                !HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.Primitives.ScrollBar)))
                            {
                                control.OnDoubleClick(mouseArg);
                            }

                            if (control is TreeView)
                            {
                                (control as TreeView).RaiseNodeMouseDoubleClick(arg);
                            }

                            // Grids keep their own focus handling; all other controls are focused
                            // after a double-click.
                            if (
                                !(control is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid))
                            {
                                DoFocus(control);
                            }
                        }
                        else if (mouseMode == MouseMode.SingleClick)
                        {
                            // Finds the cell the release landed in: the emulated cell control, if
                            // any, and the grid library's cell base.
                            var cell_control =
                                GetAncestorOfType(arg.OriginalSource, typeof(Emulation.DataGrid.ICellControl)) as
                                    Emulation.DataGrid.ICellControl;

                            var cell_base = GetAncestorOfType(arg.OriginalSource, typeof(Telerik.Windows.Controls.GridView.GridViewCellBase))
                                as Telerik.Windows.Controls.GridView.GridViewCellBase;

                            Emulation.DataGrid.ExtendedDataGrid edg = control as Emulation.DataGrid.ExtendedDataGrid;

                            if (cell_control != null)
                            {
                                // A cell control takes selection itself, and the grid's selected
                                // cell is not cleared.
                                cell_control.Select();
                            }
                            else
                            {
                                if (edg != null)
                                {
                                    // Releasing on a grid part that is not a data cell, or on no
                                    // cell at all, clears the grid's selected cell.
                                    if ((cell_base == null) || (cell_base is Telerik.Windows.Controls.GridView.GridViewCell) == false)
                                    {
                                        edg.ClearSelectedCell();
                                    }
                                }
                            }

                            if (cell_base != null)
                            {
                                // Flag columns raise a plain click on the control. Data cells
                                // become current and raise a cell click. Other cell kinds, such as
                                // headers, raise the grid's click.
                                if (cell_base.Column is Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.FlagColumn)
                                {
                                    control.OnClick(arg);
                                }
                                else if (cell_base is Telerik.Windows.Controls.GridView.GridViewCell)
                                {
                                    (cell_base as Telerik.Windows.Controls.GridView.GridViewCell).IsCurrent = true;
                                    edg.OnCellClick(arg);
                                }
                                else
                                {
                                    edg.OnClick(arg);
                                }
                            }
                            else if (edg == null && !HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.Primitives.ScrollBar)) && !(control is MonthCalendar))
                            {
                                control.OnClick(arg);
                            }

                            // List boxes report a selection change on every left or middle single
                            // click, even when the index stayed the same. List views raise click
                            // and selection change on every single click, whatever the button.
                            if ((control is ListBox) && arg.ChangedButton != MouseButton.Right)
                            {
                                (control as ListBox).OnSelectedIndexChanged(arg);
                            }
                            else if (control is ListView)
                            {
                                (control as ListView).RaiseClickEvent(arg);
                                (control as ListView).OnSelectedIndexChanged(arg);
                            }
                        }
                    }

                    // Forms and DateTimePickers get mouse-up only when a press was recorded. All
                    // other controls always get it.
                    if ((!(control is Form) && (!(control is DateTimePicker))) || (mouseMode != MouseMode.None))
                    {
                        control.OnMouseUp(mouseArg);

                    }
                    
                }
                
                // Clears the press state so the next release is not taken as part of this click.
                // Branches that returned early leave mouseMode unchanged.
                mouseMode = MouseMode.None;
            }
        }

        /// <summary>
        /// Passes the drag-continue query to the emulated control under the pointer, wrapped in the
        /// form's own event args. MDI child forms and embedded forms forward nothing.
        /// </summary>
        internal void HandlePreviewQueryContinueDrag(object sender, System.Windows.QueryContinueDragEventArgs arg)
        {
            IControl control = GetIControl(arg.OriginalSource);

            if (control != null)
            {
                if ((MdiParent != null) || (isEmbedded == true))
                {
                    return;
                }
                else
                {
                    control.OnQueryContinueDrag(new QueryContinueDragEventArgs(arg));
                }
            }
        }

        /// <summary>
        /// Runs after a close that HandleWindowClosing did not cancel, and performs all teardown
        /// and the activation hand-off.
        /// </summary>
        internal void HandleWindowClosed()
        {
            // The same args instance is passed to every closed, focus and activation callback
            // below.
            FormClosedEventArgs formClosedArg = new FormClosedEventArgs();
            Form parentForm = null;

            // Raised first, while the form is still linked to its parent, toolbars and open-form
            // list.
            OnFormClosed(formClosedArg);


            /**Need to close RibbonBar but if I do it here is too late**/
            if (toolbar != null)
            {
                toolbar.Close();
            }

            if (namedToolbars != null && namedToolbars.Count > 0)
            {
                // Only named toolbars that have a window are closed and released. Toolbars without
                // one are skipped.
                List<NamedToolBar> namedToolBars = new List<NamedToolBar>(namedToolbars.Where((f) => f.ToolBarWindow != null));

                namedToolBars.ForEach((f) => f.ToolBarWindow.CloseAndReleaseToolBar());
            }

            RemoveFromToolWindowMenu();
            if (startupPage != null)
            {
                // Detaches the layout handler, so the closed form stops updating dock site bounds
                // when the startup page re-lays out.
                startupPage.LayoutUpdated -= startupPageLayoutHandler;
            }

            if (MdiParent != null)
            {
                // Unlinks the form from all three parent lists, so it can no longer be picked as
                // the next active child.
                MdiParent.mdiChildren.Remove(this);
                MdiParent.ownedForms.Remove(this);
                MdiParent.activationOrder.Remove(this);
                RemoveFromParentWindowMenu();

                if (MdiParent.mdiChildren.Count == 0)
                {
                    // Once the last MDI child is gone, the MDI host leaves its maximized state.
                    ActiproSoftware.Windows.Controls.Docking.StandardMdiHost standardMdiHost = (MdiParent.dockSite.Workspace.Content as StandardMdiHost);
                    standardMdiHost.AreWindowsMaximized = false;
                }

                // activationOrder ends with the most recently activated form. For example, closing
                // C from [A, B, C] leaves [A, B], so count is 2 and B becomes the active MDI
                // child.
                int count = MdiParent.activationOrder.Count;

                if (count == 0)
                {
                    /*
                     * Work for when a child mdi form is closed without the 
                     * parent receiving the activated event. 
                     */
                    parentForm = MdiParent;

                    if (parentForm.menuDecorator != null)
                    {
                        parentForm.menuDecorator.AreButtonsVisible = false;
                    }

                    if (parentForm.ribbon != null)
                    {
                        parentForm.ribbon.AreMdiButtonsVisible = false;
                    }

                    if (Application.MenuBarAsRibbonBar == true)
                    {
                        parentForm.ReplaceRibbonItems(parentForm);
                    }
                    else
                    {
                        parentForm.ReplaceMenuItems(parentForm);
                    }
                }
                else
                {
                    parentForm = MdiParent.activationOrder[count - 1];
                    MdiParent.ActiveMdiChild = parentForm;
                }
            }
            else if (Owner != null)
            {
                // An owned form is unlinked in the same way, but no ActiveMdiChild is set. The
                // owner or its most recently activated remaining owned form becomes the target.
                Owner.ownedForms.Remove(this);
                Owner.activationOrder.Remove(this);

                int count = Owner.activationOrder.Count;

                if (count == 0)
                {
                    parentForm = Owner;
                }
                else
                {
                    parentForm = Owner.activationOrder[count - 1];
                }
            }

            // The hand-off runs only when the closing form held focus. Closing a background form
            // leaves focus where it is.
            if (this == focusForm)
            {
                OnDeactivate(formClosedArg);
                LabelEditor.StopEditing();
                if (activeControl != null)
                {
                    // The closing form's active control gets leave and lost-focus, and is marked
                    // unfocused, before focus moves.
                    activeControl.OnLeave(formClosedArg);
                    activeControl.OnLostFocus(formClosedArg);
                    activeControl.Focused = false;
                }

                // A target that is itself closing, flagged by HandleWindowClosing, is skipped, so
                // focus is not handed to a form on its way out.
                if ((parentForm != null) && (parentForm.IsClosing == false))
                {
                    focusForm = parentForm;
                    parentForm.MarkActivated();
                    parentForm.UpdateMDIParentTitle();
                    parentForm.ConfigureMdiParentMenu();
                    // The form gets got- and lost-focus and is marked unfocused, so logical focus
                    // ends on its active control. That control then receives enter, got-focus and
                    // the Focused flag.
                    parentForm.OnGotFocus(formClosedArg);
                    parentForm.OnLostFocus(formClosedArg);
                    parentForm.Focused = false;

                    if (parentForm.activeControl != null)
                    {
                        parentForm.activeControl.OnEnter(formClosedArg);
                        parentForm.activeControl.OnGotFocus(formClosedArg);
                        parentForm.activeControl.Focused = true;
                    }

                    parentForm.OnActivated(formClosedArg);
                    parentForm.MarkActivated();
                    // Keeps ActiveForm in step with the newly set focusForm.
                    ActiveForm = Form.focusForm;

                    // The target's hosting window is activated too, so it comes to the front. For
                    // an MDI child host, the parent's active child is set again.
                    if ((parentForm.containingForm != null) &&
                        (parentForm.containingForm.FormType == ParentFormType.StandardForm))
                    {
                        parentForm.containingForm.Activate();
                    }
                    else if ((parentForm.containingForm != null) &&
                             (parentForm.containingForm.FormType == ParentFormType.MdiChildForm))
                    {
                        parentForm.containingForm.Activate();

                        // V60.2 workaround
                        parentForm.UpdateMDIParentTitle();
                        parentForm.MdiParent.ActiveMdiChild = parentForm;
                    }
                }
            }

            // The form leaves the open-form list only after every callback above has run.
            openForms.Remove(this);
            HandleClosed();
        }

        /// <summary>
        /// Returns true when a handler cancelled the close. The caller then must not proceed to
        /// HandleWindowClosed.
        /// </summary>
        internal bool HandleWindowClosing()
        {
            CancelEventArgs eventArgs = new CancelEventArgs();
            Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid editGrid = Elmerio.TD.Runtime.Wpf.Emulation.DataGrid.ExtendedDataGrid.EditGrid;

            // When the static edit grid has a drop-down column current, the grid is focused before
            // the closing handlers run.
            if ((editGrid != null) &&
                (editGrid.CurrentColumn != null) && (editGrid.CurrentColumn is DropDownColumn))
            {
                editGrid.Focus();
            }

            // IsClosing is true while OnClosing handlers run, so code they trigger can tell a
            // close is under way.
            IsClosing = true;
            OnClosing(eventArgs);
            // Same as !eventArgs.Cancel: a cancelled close clears the flag, and an accepted one
            // leaves it set.
            IsClosing = (eventArgs.Cancel == true) ? false : true;

            return eventArgs.Cancel;
        }

        /// <summary>
        /// Keeps the dock site's hosted window containers sized to the startup page after every
        /// layout pass. It is unsubscribed in HandleWindowClosed.
        /// </summary>
        private void startupPage_LayoutUpdated(object sender, EventArgs e)
        {
            dockSite.UpdateHostedWindowContainerBounds();
        }

        /// <summary>
        /// Empty hook raised on the form that takes over activation after another form closes;
        /// overrides need not call base.
        /// </summary>
        protected virtual void OnActivated(EventArgs arg)
        {
        }

        /// <summary>
        /// Setting arg.Cancel in an override stops the close; HandleWindowClosing returns that
        /// value.
        /// </summary>
        protected virtual void OnClosing(CancelEventArgs arg)
        {
        }

        /// <summary>
        /// Raised by HandleWindowClosed only when the closing form held focus, before its active
        /// control loses focus.
        /// </summary>
        protected virtual void OnDeactivate(EventArgs arg)
        {
        }

        /// <summary>
        /// Raised at the start of HandleWindowClosed, before any teardown.
        /// </summary>
        protected virtual void OnFormClosed(FormClosedEventArgs arg)
        {
        }

        /// <summary>
        /// Empty hook; the base class does nothing.
        /// </summary>
        protected virtual void OnHelpRequested(HelpEventArgs arg)
        {
        }

        /// <summary>
        /// Empty hook; the base class does nothing.
        /// </summary>
        protected virtual void OnLoad(EventArgs arg)
        {
        }

        /// <summary>
        /// Empty hook; the base class does nothing.
        /// </summary>
        protected virtual void OnShown(EventArgs args)
        {
        }

        /// <summary>
        /// Public no-op.
        /// </summary>
        public void OnContentInitialized()
        {

        }

        protected override void OnInitialized(EventArgs e)
        {
            // Runs the base WPF initialization before logging.
            base.OnInitialized(e);
            Log("OnInitislize called");
        }
    }
}
