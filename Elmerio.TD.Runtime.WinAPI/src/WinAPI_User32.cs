/*
 * Maps User32-style window, cursor and menu calls onto WPF objects and the Wpf.Emulation.Form
 * window class. Window calls cast the ISalTopLevelWindow argument to Wpf.Emulation.Form and log
 * any failure through SalTrace instead of throwing. CreatePopupMenu and TrackPopupMenu create and
 * open a ContextMenu at screen coordinates, and AppendMenuA adds items to a WPF Menu.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Elmerio.TD.Runtime.SalSystem;

namespace Elmerio.TD.Runtime.WinAPI
{
	/// <summary> 
	/// This class provides the built-in functions for API functions in the User32.dll library.
	/// </summary>
	public class WinAPI_User32
	{
		private WinAPI_User32()
		{
		}

		/// <summary> 
		/// Creates an empty context menu (popup menu).
		/// </summary>
		/// <returns>ContextMenu object</returns>
		public static ContextMenu CreatePopupMenu()
		{
			return new ContextMenu();
		}

		public static bool GetCursorPos(ref SalLong x, ref SalLong y)
		{
			// Both outputs start as SalLong.Null, so a failed read leaves them Null rather than
			// holding earlier values.
			x = SalLong.Null;
			y = SalLong.Null;

			double xpos, ypos;

			if (Wpf.Emulation.Form.GetMousePosition(out xpos, out ypos))
            {
				// The double coordinates are cast to long, which drops the fraction, e.g. 120.7
				// becomes 120.
				x = (long)xpos ;
				y = (long)ypos ;

				return true;
            }
			else
				return false;
		}

		public static Windows.ISalTopLevelWindow SetActiveWindow(Windows.ISalTopLevelWindow form)
		{
			Windows.ISalTopLevelWindow oldActiveWin = null;

			try
			{
				Wpf.Emulation.Form activeform = (Wpf.Emulation.Form)form;
				// The previously active form is captured before Activate so it can be returned; if
				// either cast fails, the catch returns null.
				oldActiveWin = (Windows.ISalTopLevelWindow)Wpf.Emulation.Form.ActiveForm;
				activeform.Activate();
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("WinAPI_User32", "SetActiveWindow", ex.Message, System.Diagnostics.TraceLevel.Error);
				oldActiveWin = null;
			}

			return oldActiveWin;
		}

		public static bool ShowWindow(Windows.ISalTopLevelWindow form, long cmdShow)
		{
			bool oldVisible = false;
			try
            {
				Wpf.Emulation.Form activeform = (Wpf.Emulation.Form)form;
				// The prior visibility is the return value in every branch; for an unsupported
				// cmdShow the window is left unchanged.
				oldVisible = form.Visible;

				if(cmdShow == Wpf.Emulation.Form.SW_SHOWNOACTIVATE)
				{
					activeform.Visible = true;
					activeform.WindowState = Wpf.Emulation.FormWindowState.Normal;
				}
				else if(cmdShow == Wpf.Emulation.Form.SW_MAXIMIZE)
				{
					activeform.Visible = true;
					// Only the maximize command activates the window; SW_SHOWNOACTIVATE shows it
					// in the normal state without activating it.
					activeform.Activate();
					activeform.WindowState = Wpf.Emulation.FormWindowState.Maximized;
				}
				else
                {
					SalTrace.WriteLine("WinAPI_User32", "ShowWindow", 
											"Presently, only cmdShow values SW_SHOWNOACTIVATE and SW_MAXIMIZE are supported.",
											System.Diagnostics.TraceLevel.Warning);
					return oldVisible;
                }
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("WinAPI_User32", "ShowWindow", ex.Message, System.Diagnostics.TraceLevel.Error);
				return oldVisible;
			}

			return oldVisible;
		}

		public static bool AppendMenuA(Menu menu, long uFlags, long idNewItem, string itemTitle)
		{
			try
			{
				MenuItem item;

				if (uFlags == Wpf.Emulation.Menu.MF_STRING)
				{
					item = new MenuItem();
					item.Header = itemTitle ;
				}
				else if (uFlags == Wpf.Emulation.Menu.MF_SEPARATOR)
				{
					item = new MenuItem();
					// A separator is added as a MenuItem whose header is "-", not as a WPF
					// Separator.
					item.Header = "-" ;
				}
				else
				{
					SalTrace.WriteLine("WinAPI_User32", "AppendMenuA", "Requested uFlags value is not currently supported.", System.Diagnostics.TraceLevel.Warning);
					return false;
				}

				// idNewItem is a command id, not a position, so the item is always appended
				// at the end of the menu.
				menu.Items.Add(item);
			}
			catch (Exception ex)
			{
				SalTrace.WriteLine("WinAPI_User32", "AppendMenuA", ex.Message, System.Diagnostics.TraceLevel.Error);
				return false;
			}

			return true;
		}

		public static bool TrackPopupMenu(ContextMenu menu, long flags, long x, long y, UIElement owner)
		{
			// Absolute placement makes the offsets screen coordinates; IsOpen is set last so the
			// menu opens at the configured spot.
			menu.Placement = System.Windows.Controls.Primitives.PlacementMode.Absolute;
			menu.HorizontalOffset = x;
			menu.VerticalOffset = y;
			menu.IsOpen = true;
			return true;
		}

	}
}
