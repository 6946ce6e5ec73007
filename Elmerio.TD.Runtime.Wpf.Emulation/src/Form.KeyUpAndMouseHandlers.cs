/*
 * Turns WPF preview keyboard and mouse events into the emulated Windows Forms event sequence: key
 * up becomes KeyUp, Click, CheckedChanged and selection events, and mouse down moves emulated
 * focus between controls and forms. The handlers share state through fields: the static keyboard
 * device and focusForm, Form.ActiveForm, keyDownForm, and the per-form mouseMode and
 * mouseDownPoint. Double clicks only switch mouseMode, which the single-click path and
 * HandlePreviewMouseMove later read. HandlePreviewMouseDown does most of the work: it commits grid
 * edits, picks the control that should receive focus, raises Leave, LostFocus and Validating on
 * the old control, and rolls focus back when validation is cancelled.
 */
namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	using System;
	using System.ComponentModel;
	using System.Windows;
	using System.Windows.Input;
	using ActiproSoftware.Windows.Controls.Docking;
	using Telerik.Windows.Controls.GridView;
	using Elmerio.TD.Runtime.Wpf.Emulation.DataGrid;
	
	/// <summary>
	/// Represents a form in the application.
	/// </summary>
	public partial class Form : System.Windows.Controls.UserControl, IControl, IDockingControl, System.Windows.IInputElement, INativeControl
	{
		#region event handling
		/// <summary>
		/// For a top-level, non-embedded form, translates a WPF key up into emulated events. With
		/// KeyPreview set, the parent form sees the key first and, by setting Handled, can stop the
		/// control from seeing it.
		/// </summary>
		internal void HandlePreviewKeyUp(object sender, System.Windows.Input.KeyEventArgs arg)
		{
			keyboard = arg.KeyboardDevice;
			if (this.statusBar != null)
			{
				this.statusBar.Refresh(Emulation.Form.keyboard);
			}
			IControl sourceControl = GetIControl(arg.OriginalSource);
			// evt is built before the early returns; its Handled flag is how a KeyPreview listener
			// on the parent form stops the control-level dispatch below.
			Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs evt = new Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs(arg, sourceControl);
			
			// Only a key up on the form that recorded keyDownForm goes on; clearing it means a
			// second key up with no new key down set in between is dropped.
			if (keyDownForm != FindForm(arg.OriginalSource)) return;
			keyDownForm = null;
			
			// Key ups whose source is not an emulated control, and key ups in MDI children or
			// embedded forms, get no dispatch from this handler.
			if (sourceControl == null || this.MdiParent != null || this.isEmbedded) 
			{
				return;
			}
			
			if (sourceControl is ComboBox)
			{
				ComboBox comboBox = sourceControl as ComboBox;
				switch (arg.Key)
				{
					case Key.Up:
					case Key.Down:
					{
						// With the drop-down open, an arrow only moves the highlight, so
						// TextChanged, KeyDown and SelectedIndexChanged fire; when it is closed,
						// the arrow changes the selection directly, so SelectionChangeCommitted
						// fires first.
						if (comboBox.IsDropDownOpen)
						{
							comboBox.OnTextChanged(arg);
							comboBox.RaiseKeyDownEvent(arg);
							comboBox.OnSelectedIndexChanged(arg);
						}
						else
						{
							comboBox.OnSelectionChangeCommitted(arg);
							comboBox.OnTextChanged(arg);
							comboBox.RaiseKeyDownEvent(arg);
							comboBox.OnSelectedIndexChanged(arg);
						}
						break;
					}
					// Caret movement keys change neither the text nor the selection, so no event
					// is raised.
					case Key.Left:
					case Key.Right:
					case Key.Home:
					case Key.End:
					{
						break;
					}
					default:
					{
						comboBox.OnTextChanged(arg);
						break;
					}
				}
			}
			else if (sourceControl is ListBox)
			{
				ListBox listBox = sourceControl as ListBox;
				// Space toggles an item's selection in a list box, so only that key reports a
				// selection change.
				if (arg.Key == Key.Space)
				{
					listBox.OnSelectedIndexChanged(arg);
				}
			}
			else if (sourceControl is ListView)
			{
				ListView grid = sourceControl as ListView;
				// Only Up and Down move the selected row of a ListView.
				if (arg.Key == Key.Up || arg.Key == Key.Down)
				{
					grid.OnSelectedIndexChanged(arg);
				}
			}
		
			if (!(sourceControl is Form) && this.KeyPreview)
			{
				sourceControl.ParentForm.OnKeyUp(evt);
				// Enter and Space activate button-like controls, so the parent form also gets a
				// Click during preview.
				if ((arg.Key == Key.Enter || arg.Key == Key.Space) && (sourceControl is CheckBox || sourceControl is Button || sourceControl is RadioButton))
				{
					sourceControl.ParentForm.OnClick(arg);
				}
				// When the preview listener handled the key on a CheckBox, CheckedChanged is still
				// raised here, because the return below skips the control's own Enter/Space path.
				if (sourceControl is CheckBox && evt.Handled && (arg.Key == Key.Enter || arg.Key == Key.Space))
				{
					(sourceControl as CheckBox).OnCheckedChanged(arg);
				}
				if (evt.Handled) return; 
			}
			sourceControl.OnKeyUp(evt);
			// Enter and Space are the activation keys for buttons, check boxes and radio buttons.
			if (arg.Key == Key.Enter || arg.Key == Key.Space)
			{
				if (sourceControl is Button)
				{
					sourceControl.OnClick(arg);
					DialogResult result = (sourceControl as Button).DialogResult;
					// A button whose DialogResult is not None passes it to the form, as pressing
					// it with the mouse would.
					if (result != Emulation.DialogResult.None)
					{
						this.DialogResult = result;
					}
				}
				else if (sourceControl is CheckBox)
				{
					CheckBox checkBox = sourceControl as CheckBox;
					// Queued on the dispatcher at Input priority, so Click and CheckedChanged run
					// after this key-up handler has returned, not inside it.
					this.Dispatcher.BeginInvoke(new System.Action( () => { checkBox.OnClick(arg); checkBox.OnCheckedChanged(arg); }), System.Windows.Threading.DispatcherPriority.Input);
				}
				else if (sourceControl is RadioButton)
				{
					RadioButton radio = sourceControl as RadioButton;
					this.Dispatcher.BeginInvoke(new System.Action( () => { radio.OnClick(arg); radio.OnCheckedChanged(arg); }), System.Windows.Threading.DispatcherPriority.Input);
				}
			}
		}
		
		/// <summary>
		/// A double click only sets mouseMode to DoubleClick. It is ignored when mouseMode is still
		/// None, a BrowserForm ancestor exists, and the click is on no control or on a form
		/// surface.
		/// </summary>
		internal void HandlePreviewMouseDoubleClick(object sender, MouseButtonEventArgs arg)
		{
			BrowserForm browse = GetAncestorOfType(arg.OriginalSource, typeof(BrowserForm), false) as BrowserForm;
			IControl sourceControl = GetAncestorOfType(arg.OriginalSource, typeof(IControl)) as IControl;
			
			// If we doubleclick over an Index and there is a browser present at the top of the form, then ignore the double click event !
			if ((this.mouseMode == MouseMode.None) && (browse != null))
			{
				if ((sourceControl == null) || (sourceControl is Form)) return;
			}

			this.mouseMode = MouseMode.DoubleClick;
		}
		
		/// <summary>
		/// Marks mouse downs inside an ExtendedDataGrid as handled, which in WPF stops the routed
		/// event from reaching ordinary handlers.
		/// </summary>
		private void HandlePreviewMouseDownIgnore(object sender, MouseButtonEventArgs arg)
		{
			if (HasAncestorOfType(arg.OriginalSource, typeof(ExtendedDataGrid)))
			{
				arg.Handled = true;
			}
		}
		
		/// <summary>
		/// Emulates Windows Forms focus on mouse down. Its steps, in order: detect double clicks,
		/// commit open edits, leave early for MDI children, menus, tabs and title bars, choose the
		/// target control, move focus with Leave, LostFocus and Validating, then run per-control
		/// actions and raise OnMouseDown.
		/// </summary>
		internal void HandlePreviewMouseDown(object sender, MouseButtonEventArgs arg)
		{
			IControl sourceControl = GetIControl(arg.OriginalSource);
			
			// Special case to capture double click
			if (arg.ClickCount > 1)
			{
				// A second press of a double click sets mouseMode and returns, so it never runs
				// the focus logic a second time.
				BrowserForm browse = GetAncestorOfType(arg.OriginalSource, typeof(BrowserForm), false) as BrowserForm;

				// If we doubleclick over an Index and there is a browser present at the top of the form, then ignore the double click event !
				if ((this.mouseMode == MouseMode.None) && (browse != null))
				{
					if ((sourceControl == null) || (sourceControl is Form)) return;
				}

				this.mouseMode = MouseMode.DoubleClick;
				return;
			}
			
			// Clicks that land on no emulated control do nothing at all.
			if (sourceControl != null) 
			{
				EventArgs evt = new EventArgs();
				System.Windows.Controls.TabItem newTab = null;
				ActiproSoftware.Windows.Controls.Docking.Primitives.TitleBarButton tbb = GetAncestorOfType(arg.OriginalSource, typeof(ActiproSoftware.Windows.Controls.Docking.Primitives.TitleBarButton)) as ActiproSoftware.Windows.Controls.Docking.Primitives.TitleBarButton;
				
				Form form = FindForm(arg.OriginalSource);
				// wasEmbedded is true when the click hit a form's own surface inside a DockPanel;
				// such clicks skip focus moves and OnMouseDown below.
				bool wasEmbedded = (sourceControl is Form) && HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.DockPanel));
				
				// dataGrid is set when the clicked control is an ExtendedDataGrid; together with
				// gridViewCell it decides whether an edit is committed and which cell becomes
				// current.
				ExtendedDataGrid dataGrid = (sourceControl is ExtendedDataGrid) ? (sourceControl as ExtendedDataGrid) : GetAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.GridViewColumnHeader)) as ExtendedDataGrid;
				GridViewCell gridViewCell = GetAncestorOfType(arg.OriginalSource, typeof(GridViewCell)) as GridViewCell;
				
				// EditGrid is static, so an edit open in any grid on any form is committed when
				// the click lands elsewhere.
				ExtendedDataGrid editDataGrid = ExtendedDataGrid.EditGrid;
				
				System.Windows.Controls.GridViewColumnHeader columnHeader = GetAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.GridViewColumnHeader)) as System.Windows.Controls.GridViewColumnHeader;
				
				// The press point is stored relative to the form that contains the clicked
				// element, not relative to this form.
				this.mouseDownPoint = arg.GetPosition(form);
				
				// Take the current focus off the current cell being editted
				if (!HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.MenuItem)))
				{
					// An open cell edit is committed unless the click is on that same grid's
					// current cell; if the commit fails the click is abandoned and focus stays in
					// the cell.
					if (editDataGrid != null)
					{
						if (dataGrid != editDataGrid || ((GridViewDataControl)editDataGrid).CurrentCell != gridViewCell)
						{
							// Commit any pending changes
							if (!editDataGrid.CommitCellEdit())
							{
								return;
							}
						}
					}
					PopupEditor.EndEdit();
				}
				
				// MDI children and embedded forms stop after edits are committed; focus handling
				// below runs only in the top-level form.
				if (this.MdiParent != null || this.isEmbedded) return;
				
				if (form != null && form.IsMdiContainer)
				{
					// In an MDI container, clicks on the ribbon or a menu leave emulated focus
					// unchanged.
					if (HasAncestorOfType(arg.OriginalSource, typeof(Ribbon)) || HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.Menu)))
					{
						return;
					}
				}
				
				// Deal with tabs
				if (sourceControl is TabControl)
				{
					// Clicks on a TabControl outside every tab header and outside the scrolling
					// tab panel are swallowed. A hit header is kept in newTab and selected near
					// the end.
					if ((newTab = GetAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.TabItem)) as System.Windows.Controls.TabItem) == null)
					{
						if (GetAncestorOfType(arg.OriginalSource, typeof(ScrollingTabPanel)) == null)
						{
							arg.Handled = true;
							return;
						}
					}
				}
				
				if (keyboard != null)
				{
					// While Ctrl or Shift is held on the last keyboard device, clicks in a text
					// box are marked handled.
					if ((keyboard.Modifiers & ModifierKeys.Control) != 0 || (keyboard.Modifiers & ModifierKeys.Shift) != 0)
					{
						if (HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.Primitives.TextBoxBase)))
						{
							arg.Handled = true;
						}
					}
				}
				
				if (tbb != null)
				{
					// The docking title-bar button is identified only by its tooltip text.
					// Minimize moves the focus form's active control out and back in, and Restore
					// only moves it back in; the form loses focus in both cases.
					object label = tbb.ToolTip;
					if ("Minimize".Equals(label))
					{
						LabelEditor.StopEditing();
						if (Emulation.Form.focusForm.activeControl != null)
						{
							Emulation.Form.focusForm.activeControl.OnLeave(evt);
							Emulation.Form.focusForm.activeControl.OnLostFocus(evt);
							Emulation.Form.focusForm.activeControl.Focused = false;
						}
		
						Emulation.Form.focusForm.OnLostFocus(evt);
						Emulation.Form.focusForm.Focused = false;
						
						if (Emulation.Form.focusForm.activeControl != null)
						{
							Emulation.Form.focusForm.activeControl.OnEnter(evt);
							Emulation.Form.focusForm.activeControl.OnGotFocus(evt);
							Emulation.Form.focusForm.activeControl.Focused = true;
						}
					}
					else if ("Restore".Equals(label))
					{
						LabelEditor.StopEditing();
						Emulation.Form.focusForm.OnLostFocus(evt);
						Emulation.Form.focusForm.Focused = false;
						
						if (Emulation.Form.focusForm.activeControl != null)
						{
							Emulation.Form.focusForm.activeControl.OnEnter(evt);
							Emulation.Form.focusForm.activeControl.OnGotFocus(evt);
							Emulation.Form.focusForm.activeControl.Focused = true;
						}
					}
					// Any title-bar button click ends here, whatever its tooltip.
					return;
				}

				// Deal with embedded forms
				if (wasEmbedded)
				{
					// Clicking the surface of an embedded form that is already active re-raises
					// Enter and GotFocus on its active control when it is not the focus form;
					// focusForm itself is left unchanged.
					if (form == Form.ActiveForm)
					{
						if (form != Emulation.Form.focusForm)
						{
							if (form.activeControl != null)
							{
								form.activeControl.OnEnter(evt);
								form.activeControl.OnGotFocus(evt);
								form.activeControl.Focused = true;
							}
						}
						return;
					}
				}

				// control starts as the focus form's active control and ends as the control that
				// should own focus after the click.
				IControl control = Emulation.Form.focusForm.activeControl;
				// A click in the focus form on its current MDI child raises MouseDown on the
				// child, activates its docking window and updates the parent's title, with no
				// focus change.
				if (Emulation.Form.focusForm == form.MdiParent && sourceControl == Emulation.Form.focusForm.ActiveMdiChild)
				{
					form.OnMouseDown(arg);
					((DockingWindow)(form.containingForm as MdiChildForm)).Activate(true);
					form.UpdateMDIParentTitle();
					return;
				}
		
				// A focusable control other than the current one becomes the target; a TabPage
				// hands off to its FocusControl, which is given WPF focus later through the
				// dispatcher.
				if ((Emulation.Form.focusForm.activeControl != sourceControl) && ((sourceControl as System.Windows.FrameworkElement).Focusable))
				{
					control = sourceControl;
					if (control is TabPage)
					{
						IControl pageFocus;
						if ((pageFocus = (control as TabPage).FocusControl) != null)
						{
							control = pageFocus;
							this.Dispatcher.BeginInvoke(new System.Action( () => DoFocus(pageFocus) ));
						}
					}
				}
				else if (sourceControl is Form && sourceControl != Emulation.Form.focusForm)
				{
					control = form.activeControl;
				}
				else
				{
					control = Emulation.Form.focusForm.activeControl;
				}
		
				// focusMoved stays false when the target equals the current control or is filtered
				// out below; the fallback block near the end then runs.
				bool focusMoved = false;
				if (Emulation.Form.focusForm.activeControl != control)
				{
					if (control != null || form != Emulation.Form.focusForm)
					{
						// Right clicks on a ListBox, or on a DropDownList ComboBox, never move
						// focus.
						if (!(sourceControl is ListBox) || (arg.ChangedButton != MouseButton.Right))
						{
							if (!(sourceControl is ComboBox) || (arg.ChangedButton != MouseButton.Right) || ((sourceControl as ComboBox).DropDownStyle != ComboBoxStyle.DropDownList))
							{
								CancelEventArgs cancel = new CancelEventArgs();
								
								// If the focus form is active and another form was clicked, it is
								// deactivated; if ActiveForm and focusForm differ, the focus
								// form's events are replayed and it is made ActiveForm first, so
								// the two agree before focus leaves.
								if (Emulation.Form.focusForm == Form.ActiveForm && Emulation.Form.focusForm != form)
								{
									Emulation.Form.focusForm.OnDeactivate(evt);
								}
								else if (Form.ActiveForm != Emulation.Form.focusForm)
								{
									if (Form.ActiveForm != null)
									{
										Form.ActiveForm.OnDeactivate(evt);
									}

									LabelEditor.StopEditing();
									if (Emulation.Form.focusForm.activeControl != null)
									{
										Emulation.Form.focusForm.activeControl.OnLeave(evt);
										Emulation.Form.focusForm.activeControl.OnLostFocus(evt);
									}

									Emulation.Form.focusForm.OnLostFocus(evt);
									
									if (Emulation.Form.focusForm.activeControl != null)
									{
										Emulation.Form.focusForm.activeControl.OnEnter(evt);
										Emulation.Form.focusForm.activeControl.OnGotFocus(evt);
									}
									Emulation.Form.focusForm.OnActivated(evt);
									Emulation.Form.focusForm.MarkActivated();
									Emulation.Form.focusForm.ConfigureMdiParentMenu();
									Form.ActiveForm = Emulation.Form.focusForm;
								}
								// The old control leaves first: Leave, LostFocus, Focused cleared,
								// then Validating, as in Windows Forms.
								if (Emulation.Form.focusForm.activeControl != null)
								{
									LabelEditor.StopEditing();
									Emulation.Form.focusForm.activeControl.OnLeave(evt);
									Emulation.Form.focusForm.activeControl.OnLostFocus(evt);
									Emulation.Form.focusForm.activeControl.Focused = false;

									// When focus crosses forms at top level, or this form is not a
									// standard form, the clicked form also loses focus.
									if ((Emulation.Form.focusForm != form && this.containingForm == null) || this.GetFormType() != ParentFormType.StandardForm)
									{
										LabelEditor.StopEditing();
										form.OnLostFocus(evt);
										form.Focused = false;
									}

									// GroupBox targets and a null target do not trigger Validating
									// on the old control.
									if (control != null && !(control is GroupBox))
									{
										if (Emulation.Form.focusForm == form || this.containingForm == null || this.GetFormType() != ParentFormType.StandardForm)
										{
											Emulation.Form.focusForm.activeControl.OnValidating(cancel);
										}
									}
									// Validation cancelled: the target gives focus back and the
									// old control re-enters, so focus stays where it was.
									if (cancel.Cancel)
									{
										LabelEditor.StopEditing();

										if (Form.ActiveForm == null || Form.ActiveForm == form)
										{
											control.OnLostFocus(evt);
											control.Focused = false;
										}
										else
										{
											Form.ActiveForm.activeControl.OnLeave(evt);
											Form.ActiveForm.activeControl.OnLostFocus(evt);
											Form.ActiveForm.activeControl.Focused = false;
										}
										
										Emulation.Form.focusForm.activeControl.OnEnter(evt);
										Emulation.Form.focusForm.activeControl.OnGotFocus(evt);
										Emulation.Form.focusForm.activeControl.Focused = true;
										
										// Even when focus returns, the clicked form still becomes
										// the active form.
										if (form != Form.ActiveForm)
										{
											form.OnActivated(evt);
											form.MarkActivated();
											form.ConfigureMdiParentMenu();
											Form.ActiveForm = form;
										}
										else if (sourceControl is CheckBox || sourceControl is ComboBox || sourceControl is ListBox || sourceControl is Button || sourceControl is RadioButton || sourceControl is RichTextBox || sourceControl is TreeView || Emulation.Form.focusForm != form)
										{
											sourceControl.OnMouseDown(new Emulation.MouseEventArgs(sourceControl, arg));
										}
										
										// When the focus form is the active form the click is
										// consumed and mouseMode reset; otherwise validation runs
										// a second time.
										if (Emulation.Form.focusForm == Form.ActiveForm)
										{
											this.mouseMode = MouseMode.None;
											arg.Handled = true;
											return;
										}
										
										cancel.Cancel = false;
										LabelEditor.StopEditing();
										if (Emulation.Form.focusForm.activeControl != null)
										{
											Emulation.Form.focusForm.activeControl.OnLeave(evt);
											Emulation.Form.focusForm.activeControl.OnLostFocus(evt);
											Emulation.Form.focusForm.activeControl.OnValidating(cancel);
										}
							
										// If the second validation also cancels, focus events are
										// replayed on both forms' active controls and the active
										// form's control gets the mouse down; either way the click
										// stays unhandled with mouseMode SingleClick.
										if (cancel.Cancel)
										{
											if (Form.ActiveForm.activeControl != null)
											{
												Form.ActiveForm.activeControl.OnLostFocus(evt);
											}
											if (Emulation.Form.focusForm.activeControl != null)
											{
												Emulation.Form.focusForm.activeControl.OnEnter(evt);
												Emulation.Form.focusForm.activeControl.OnGotFocus(evt);
												Emulation.Form.focusForm.activeControl.OnLeave(evt);
												Emulation.Form.focusForm.activeControl.OnLostFocus(evt);
												Emulation.Form.focusForm.activeControl.OnValidating(cancel);
											}
											if (Form.ActiveForm.activeControl != null)
											{
												Form.ActiveForm.activeControl.OnLeave(evt);
												Form.ActiveForm.activeControl.OnLostFocus(evt);
											}
											if (Emulation.Form.focusForm.activeControl != null)
											{
												Emulation.Form.focusForm.activeControl.OnEnter(evt);
												Emulation.Form.focusForm.activeControl.OnGotFocus(evt);
											}
											if (Form.ActiveForm.activeControl != null)
											{
												Form.ActiveForm.activeControl.OnMouseDown(new Emulation.MouseEventArgs(sourceControl, arg));
											}
										}
										this.mouseMode = MouseMode.SingleClick;
										arg.Handled = false;
										return;
									}
								}
								if (Emulation.Form.focusForm == form)
								{
									// A left click on a non-current cell only changes the current
									// cell when the grid is the target; IsCurrent is set at Loaded
									// priority, after WPF has processed this click.
									if (dataGrid != null && gridViewCell != null && !gridViewCell.IsCurrent && arg.ChangedButton != MouseButton.Right)
									{
										if (dataGrid == control)
										{
											dataGrid.OnLostFocus(arg);
											Emulation.Form.focusForm.activeControl = control;
											Emulation.Form.focusForm.MarkControlActivated();
											
											this.Dispatcher.BeginInvoke(new System.Action( () => { gridViewCell.IsCurrent = true; dataGrid.OnGotFocus(arg); }), System.Windows.Threading.DispatcherPriority.Loaded);
										}
									}
									else
									{
										// Any other target becomes the focus form's active
										// control; a grid is not sent GotFocus here.
										Emulation.Form.focusForm.activeControl = control;
										Emulation.Form.focusForm.MarkControlActivated();
										
										if (!(control is ExtendedDataGrid))
										{
											control.OnGotFocus(evt);
										}
									}
									control.Focused = true;
								}
								else
								{
									// A different form was clicked: its active control re-enters,
									// the form becomes ActiveForm, focusForm and, under an MDI
									// parent, the ActiveMdiChild.
									if (form.activeControl != null)
									{
										form.activeControl.OnEnter(evt);
										form.activeControl.OnGotFocus(evt);
										form.activeControl.Focused = true;
									}
				
									form.OnActivated(evt);
									form.MarkActivated();
									form.ConfigureMdiParentMenu();
									Form.ActiveForm = form;
									Emulation.Form.focusForm = form;
									
									if (form.MdiParent != null)
									{
										form.MdiParent.ActiveMdiChild = form;
									}
				
									// focusForm is now the clicked form, so this compares the
									// target with that form's remembered active control and moves
									// focus to the target with validation.
									if (control != Emulation.Form.focusForm.activeControl)
									{
										LabelEditor.StopEditing();
										if (Emulation.Form.focusForm.activeControl != null)
										{
											Emulation.Form.focusForm.activeControl.OnLeave(evt);
											Emulation.Form.focusForm.activeControl.OnLostFocus(evt);
											Emulation.Form.focusForm.activeControl.Focused = false;
											
											Emulation.Form.focusForm.activeControl.OnValidating(cancel);
											
											// A cancelled Validating keeps focus on the old
											// control; a CheckBox, ComboBox or ListBox still gets
											// the mouse down, and the click is consumed.
											if (cancel.Cancel)
											{
												if (control != null)
												{
													control.OnLostFocus(evt);
													control.Focused = false;
												}
												Emulation.Form.focusForm.activeControl.OnEnter(evt);
												Emulation.Form.focusForm.activeControl.OnGotFocus(evt);
												Emulation.Form.focusForm.activeControl.Focused = true;
												if ((sourceControl is CheckBox || sourceControl is ComboBox || sourceControl is ListBox || Emulation.Form.focusForm != form))
												{
													sourceControl.OnMouseDown(new MouseEventArgs(sourceControl, arg));
												}
												this.mouseMode = MouseMode.None;
												arg.Handled = true;
												return;
											}
										}

										if (control != null)
										{
											Emulation.Form.focusForm.activeControl = control;
											Emulation.Form.focusForm.MarkControlActivated();
											control.OnGotFocus(evt);
											control.Focused = true;
										}
									}
								}
								focusMoved = true;
							}
						}
					}
				}

				// With no focus move, the first click on a form raises GotFocus once
				// (initialFocusSet); otherwise a grid cell click may start a resize or change the
				// current cell, or a click on another form's surface activates that form.
				if (!focusMoved)
				{
					if (form.initialFocusSet == false)
					{
						form.initialFocusSet = true;
						
						if (control != null)
						{
							control.OnGotFocus(evt);
						}
					}
					else if (dataGrid != null && gridViewCell != null && arg.ChangedButton != MouseButton.Right)
					{
						// A resize started from the cell consumes the click, so the current cell
						// does not change.
						if (dataGrid.StartResize(gridViewCell))
						{
							arg.Handled = true;
							return;
						}
						else if (!gridViewCell.IsCurrent)
						{
							dataGrid.OnLostFocus(arg);
							
							this.Dispatcher.BeginInvoke(new System.Action( () => { gridViewCell.IsCurrent = true; dataGrid.OnGotFocus(arg); }), System.Windows.Threading.DispatcherPriority.Loaded);
						}
					}
					else if (sourceControl is Form && sourceControl != Emulation.Form.focusForm)
					{
						Emulation.Form.focusForm = sourceControl as Form;
						Emulation.Form.focusForm.OnActivated(evt);
						Emulation.Form.focusForm.MarkActivated();
						Emulation.Form.focusForm.ConfigureMdiParentMenu();
						Form.ActiveForm = Emulation.Form.focusForm;
					}
				}

				// The tab chosen earlier is selected only after focus handling, and
				// SelectedIndexChanged fires only when it differs from the current tab.
				if (newTab != null)
				{
					TabControl tabControl = sourceControl as TabControl;
					if (newTab != tabControl.SelectedItem)
					{
						tabControl.SelectedItem = newTab;
						tabControl.OnSelectedIndexChanged(arg);
					}
				}
				
				// Special Case
				if (this.mouseMode == MouseMode.None)
				{
					// A DoubleClick already set for this press is kept; only None becomes
					// SingleClick.
					this.mouseMode = MouseMode.SingleClick;
				}
				
				// While a combo box's drop-down is open it only gets the mouse down. When closed,
				// a left click on a non-editable box, or on its toggle button, opens it.
				if (sourceControl is ComboBox)
				{
					ComboBox comboBox = sourceControl as ComboBox;
					if (comboBox.IsDropDownOpen)
					{
						sourceControl.OnMouseDown(new MouseEventArgs(sourceControl, arg));
						return;
					}
					else
					{
						if ((!comboBox.IsEditable || GetAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.Primitives.ToggleButton)) != null) && (arg.ChangedButton != MouseButton.Right))
						{
							comboBox.OnDropDown(arg);
						}
					}
				}
				else if (sourceControl is ListView)
				{
					System.Windows.Controls.ListViewItem item;
					// A click on a ListView row records the point and selects that item's content.
					if ((item = GetAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.ListViewItem)) as System.Windows.Controls.ListViewItem) != null)
					{
						ListView listView = sourceControl as ListView;
						listView.MouseDownPoint = arg.GetPosition(listView);
						listView.SelectedItem = item.Content; 
					}
				}
				else if (sourceControl is DateTimePicker)
				{
					// A read-only DateTimePicker gets focus through DoFocus and the click is
					// marked handled.
					if ((sourceControl as DateTimePicker).IsReadOnly)
					{
						DoFocus(sourceControl);
						arg.Handled = true;
					}
				}
				
				// Column header clicks raise ColumnClick instead of MouseDown.
				if (sourceControl is ListView && columnHeader != null)
				{
					(sourceControl as ListView).OnColumnClick(columnHeader);
					return;
				}
				
				if (sourceControl is DateTimePicker)
				{
					// Clicks on a button inside the DateTimePicker reset mouseMode and raise no
					// MouseDown.
					if (HasAncestorOfType(arg.OriginalSource, typeof(System.Windows.Controls.Button)))
					{
						this.mouseMode = MouseMode.None;
						return;
					}
					
					sourceControl.OnMouseDown(new Emulation.MouseEventArgs(sourceControl, arg));
				}
				else if (!wasEmbedded)
				{
					// Clicks on an embedded form's own surface get no MouseDown.
					sourceControl.OnMouseDown(new Emulation.MouseEventArgs(sourceControl, arg));
				}
			}
		}
		
		/// <summary>
		/// Mouse moves matter only while a RichTextBox resize is active; the flag passed is true
		/// while mouseMode is SingleClick, as set by a single press.
		/// </summary>
		internal void HandlePreviewMouseMove(object sender, System.Windows.Input.MouseEventArgs arg)
		{
			RichTextBox editRTF = RichTextBox.ResizeBox;
			if (editRTF != null)
			{
				editRTF.HandleMouseMove(arg, this.mouseMode == MouseMode.SingleClick);
			}
		}
		#endregion
		
		/// <summary>
		/// Like HandlePreviewMouseDownIgnore, marks mouse ups inside an ExtendedDataGrid as
		/// handled.
		/// </summary>
		private void HandlePreviewMouseUpIgnore(object sender, MouseButtonEventArgs arg)
		{
			if (HasAncestorOfType(arg.OriginalSource, typeof(ExtendedDataGrid)))
			{
				arg.Handled = true;
			}
		}
	}
}
