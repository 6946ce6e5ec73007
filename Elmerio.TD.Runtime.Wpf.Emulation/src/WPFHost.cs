/*
 * Hosts one WPF element, or a WindowsFormsHost with a Windows Forms child, inside a ScrollViewer
 * and exposes it through IControl and INativeControl. Assigning Child wires the element up: its
 * routed events and its public CLR events are forwarded to the virtual OnWPF hook, host font
 * properties are bound onto it, and an element without explicit Width or Height is sized to follow
 * the host. Property access and method calls by name go through reflection, first on the content
 * and then on a WindowsFormsHost's child, converting strings to the target types. Method lists are
 * cached per content and dropped when Child changes.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Collections.Generic;
using System.Reflection.Emit;
using Elmerio.TD.Common;
using OpCodes = System.Reflection.Emit.OpCodes;
using System.Windows.Data;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public class WPFHost : ScrollViewer, IControl, INativeControl
	{
		/// <summary>
		/// Child control collection exposed through Controls; it is created with this host as its
		/// owner.
		/// </summary>
		private ControlList controls;
		/// <summary>
		/// Colors last assigned through BackColor and ForeColor; while they are empty, the getters
		/// fall back to Utils.
		/// </summary>
		private Color backColor;
		private Color foreColor;
		/// <summary>
		/// One delegate instance is kept so the same handler is registered for every routed event
		/// of a child.
		/// </summary>
		private RoutedEventHandler wpfHandler;
		/// <summary>
		/// Set when the child had no explicit Width (resetWidth) or Height (resetHeight) at
		/// assignment; while set, OnRenderSizeChanged copies the host's actual size onto the child
		/// in that dimension, and ChildSizeChanged clears them when the child is resized to
		/// something else by other code.
		/// </summary>
		private bool resetWidth;
		private bool resetHeight;
		private SizeChangedEventHandler childSizeChanged;
		/// <summary>
		/// Raised only while OnRenderSizeChanged sizes the child, so ChildSizeChanged leaves the
		/// tracking flags alone during those assignments.
		/// </summary>
		private bool changingChildSize;
        /// <summary>
        /// Public instance methods of the content and of a WindowsFormsHost's child, filled lazily
        /// by InvokeMethod and reset to null by the Child setter.
        /// </summary>
        private MethodInfo[] methods;
        private MethodInfo[] childMethods;
        /// <summary>
        /// Font properties forwarded from the host to each new child through bindings; see
        /// BindProperty.
        /// </summary>
        private static DependencyProperty[] boundProperties;
        static WPFHost()
        {
            // Shared by all hosts; each entry is bound on the child with a binding path equal to
            // the property's name, resolved against the host.
            boundProperties = new DependencyProperty[] { 
                FontFamilyProperty, FontSizeProperty, FontStyleProperty, FontWeightProperty,
            };
            // The default style key is overridden to the Canvas type, so implicit styles are
            // looked up under that key rather than under WPFHost.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(WPFHost), new FrameworkPropertyMetadata(typeof(Canvas)));
        }
		public WPFHost()
		{
			controls = new ControlList(this);

            Application.InitializeStyle(this);

            // Created once so every subscription made by the Child setter uses the same delegate
            // instances.
            wpfHandler = new RoutedEventHandler(WPFEvent);
            childSizeChanged += new SizeChangedEventHandler(ChildSizeChanged);
			// Scroll bars start hidden; see EnableScroll.
			EnableScroll = false;

        }

        /// <summary>
        /// Extension point called for each forwarded child event, from both routed and CLR events;
        /// eventName is the event's name and controlName the type name of its source. Setting
        /// handled marks a routed event handled, and setting cancelled sets a writable bool
        /// Cancelled property on the routed event args when one exists. For CLR events both outputs
        /// are discarded. The base implementation does nothing.
        /// </summary>
        public virtual void OnWPF(string eventName, string controlName, ref bool handled, ref bool cancelled)
        {

        }
        private void WPFEvent(object sender, RoutedEventArgs e)
       {
           string eventName = e.RoutedEvent.Name;
           // The control name is the type name of the originating element, falling back to Source
           // and then to an empty string; for mouse events the originating element is often a part
           // inside the child's template rather than the child itself.
           string controlName = e.OriginalSource != null ? e.OriginalSource.GetType().Name : e.Source != null ? e.Source.GetType().Name : string.Empty;
           bool handled = false;
           bool cancelled = false;
           this.OnWPF(eventName, controlName, ref handled, ref cancelled);
           if (handled)
           {
               e.Handled = true;
           }
           if (cancelled)
           {
               // Cancellation is applied by reflection because RoutedEventArgs has no cancel
               // member of its own; args without a writable bool Cancelled property ignore the
               // request.
               PropertyInfo prop = e.GetType().GetProperty("Cancelled");
               if (prop != null && prop.CanWrite && prop.PropertyType == typeof(bool))
               {
                   prop.SetValue(e, true, null);
               }
           }
        }
		private void ChildSizeChanged(object sender, SizeChangedEventArgs e)
		{
			// Only resizes made outside OnRenderSizeChanged count: a child given a width different
			// from the host's actual width stops following the host in that dimension, so later
			// host resizes leave it alone.
			if (!changingChildSize)
			{
				FrameworkElement child = Content as FrameworkElement;
				if (e.WidthChanged && child != null && child.Width != ActualWidth)
				{
					resetWidth = false;
				}
				if (e.HeightChanged && child != null && child.Height != ActualHeight)
				{
					resetHeight = false;
				}
			}
		}
        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            UIElement child = Content as UIElement;
            // Copies the host's rendered size onto the child in each dimension still tracked; e.g.
            // a host resized to 300 by 200 sets a tracked child's Width to 300 and Height to 200.
            if (child is FrameworkElement)
            {
                FrameworkElement element = child as FrameworkElement;
                // The flag brackets the assignments so ChildSizeChanged does not clear tracking
                // while it is set.
                changingChildSize = true;
                if (resetHeight)
                {
                    element.Height = ActualHeight;
                }
                if (resetWidth)
                {
                    element.Width = ActualWidth;
                }
                changingChildSize = false;
            }
        }
        #region INativeControl Members

        #region INativeControl Members

        /// <summary>
        /// Last visibility passed to SetNativeControlVisible.
        /// </summary>
        public bool AreNativeControlsVisible
        {
            get;
            set;
        }

        #endregion

		/// <summary>
		/// Gets or sets the child element of this control.
		/// </summary>
		public UIElement Child
		{
			get
			{
				return Content as UIElement;
			}
			set
			{
                if (Content != null)
                {
                    UIElement oldChild = Content as UIElement;
                    List<RoutedEvent> events = GetRoutedEvents(oldChild);
                    foreach (RoutedEvent evt in events)
                    {
                        RemoveHandler(evt, wpfHandler);
                    }
                    if (oldChild is FrameworkElement)
                    {
                        (oldChild as FrameworkElement).SizeChanged -= childSizeChanged;
                    }
                    Type typeImpl = Content.GetType();
                    EventInfo[] infos = typeImpl.GetEvents(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);
                    foreach (EventInfo i in infos)
                    {
                        try
                        {
                            WPFEventWrapper wrapper = new WPFEventWrapper(i, typeImpl.Name, this);
                            i.RemoveEventHandler(value, wrapper.Handler);
                        }
                        catch
                        {
                        }
                    }
                }
				// Replacing the content invalidates both cached method lists, since they describe
				// the old content's type.
				Content = value;
                this.methods = null;
                this.childMethods = null;
                if (value != null)
                {
                    // Handlers are added with handledEventsToo set, so OnWPF also sees routed
                    // events that the child's own parts already marked handled; GetRoutedEvents
                    // gathers the events owned by the child's type and its bases up to UIElement.
                    List<RoutedEvent> events = GetRoutedEvents(value);
                    foreach (RoutedEvent evt in events)
                    {
                        value.AddHandler(evt, wpfHandler, true);
                    }

                    // Each font property is bound only where the child has no local value, so
                    // fonts set directly on the child win over the host's.
                    foreach (DependencyProperty property in boundProperties)
                    {
                        BindProperty(property);
                    }
                    if (value is FrameworkElement)
                    {
                        FrameworkElement element = value as FrameworkElement;
                        element.SizeChanged += childSizeChanged;
                        // A NaN Width or Height means auto sizing; only those dimensions track the
                        // host, so a child with Width 100 keeps it while a child with no Width
                        // follows the host's width.
                        this.resetHeight = Double.IsNaN(element.Height);
                        this.resetWidth = Double.IsNaN(element.Width);
                        // Both host and child are made focusable so keyboard focus can reach the
                        // content.
                        element.Focusable = true;
                        this.Focusable = true;
                    }
                    // Each public event declared directly on the child's runtime type, not
                    // inherited ones, also gets a generated handler that forwards to OnWPF by
                    // name; events the wrapper cannot build or attach are skipped silently.
                    Type typeImpl = value.GetType();
                    EventInfo[] infos = typeImpl.GetEvents(BindingFlags.Public|BindingFlags.Instance|BindingFlags.DeclaredOnly);
                    foreach (EventInfo i in infos)
                    {
                        try
                        {
                            WPFEventWrapper wrapper = new WPFEventWrapper(i, typeImpl.Name, this);
                            i.AddEventHandler(value, wrapper.Handler);
                        }
                        catch
                        {
                        }
                    }
				}
			}            
		}

		public bool EnableScroll
		{
			get
			{
                // Only the vertical setting is read, since the setter always sets both bars
                // together.
                return VerticalScrollBarVisibility == ScrollBarVisibility.Auto;
			}
			set
			{
                if (value)
                {
                    this.VerticalScrollBarVisibility = this.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto;
                }
                else
                {
                    // Hidden rather than Disabled: the bars are not shown, but the ScrollViewer
                    // still measures content with unlimited size in both directions.
                    this.VerticalScrollBarVisibility = this.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden;
                }
			}
		}
		#endregion

		#region IControl Members
		/// <summary>
		/// Tab order is not modelled: reads always return 0 and writes are ignored.
		/// </summary>
		public int TabIndex
		{
			get
			{
				return 0;
			}
			set
			{
				
			}
		}
        /// <summary>
        /// Tries the child first, then the Windows Forms control inside a WindowsFormsHost child.
        /// Method lists are cached on first call and are cleared when Child changes. Requires
        /// non-null arguments and Content.
        /// </summary>
        public bool InvokeMethod(string name, string[] arguments, ref string result)
        {
            int count = arguments.Length;
            result = string.Empty;
            if (this.methods == null)
            {
                this.methods = this.Content.GetType().GetMethods(BindingFlags.Instance | BindingFlags.Public);
            }
            if (InvokeMethod(this.Content, methods, name, arguments, ref result))
            {
                return true;
            }
            // Only reached when no method on the WPF element matched or its invocation threw; a
            // failing call on the element therefore also falls through to the Windows Forms child.
            if (this.Content is System.Windows.Forms.Integration.WindowsFormsHost)
            {
                System.Windows.Forms.Integration.WindowsFormsHost host = this.Content as System.Windows.Forms.Integration.WindowsFormsHost;
                if (host.Child != null)
                {
                    if (this.childMethods == null)
                    {
                        this.childMethods = host.Child.GetType().GetMethods(BindingFlags.Instance | BindingFlags.Public);
                    }
                    if (InvokeMethod(host.Child, childMethods, name, arguments, ref result))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Picks the first public overload whose name matches exactly (case-sensitive), whose
        /// parameter count equals the argument count and whose string arguments all convert to its
        /// parameter types. Strings pass straight to string and object parameters, Uri parameters
        /// get path resolution, and everything else goes through Convert.ChangeType. An overload
        /// whose conversion fails is skipped, but once one is invoked an exception from it returns
        /// false without trying further overloads. The result is the return value's ToString, or
        /// empty for void or null.
        /// </summary>
        public static bool InvokeMethod(object obj, MethodInfo[] methods, string name, string[] arguments, ref string result) 
        {
            int count = arguments.Length;
            // The argument buffer is reused across candidate overloads; a candidate that matches
            // has overwritten every slot before it is invoked.
            object[] args = new object[count];
            result = string.Empty;
            foreach (MethodInfo method in methods)
            {
                ParameterInfo[] parameters = method.GetParameters();
                if (method.Name.Equals(name) && parameters.Length == count)
                {
                    bool match = true;
                    for (int i = 0; i < count; i++)
                    {
                        Type paramType = parameters[i].ParameterType;
                        if (paramType == typeof(string) || paramType == typeof(object))
                        {
                            args[i] = arguments[i];
                        }
                        else if (paramType == typeof(Uri))
                        {
                            string text = arguments[i];
                            int index = text.IndexOf("://");
                            if (index == -1 && text.IndexOf(":") == -1 && !text.StartsWith("/"))
                            {
                                string executablePath = System.Windows.Forms.Application.ExecutablePath;
                                string directoryName = System.IO.Path.GetDirectoryName(executablePath);

                                text = Uri.UriSchemeFile + "://" + directoryName + "/" + text;
                            }
                            else if (index == -1)
                            {
                                // Text with a colon but no "://", such as "C:\x.txt", just gets
                                // the file scheme prefix; text already containing "://" is used
                                // unchanged.
                                text = Uri.UriSchemeFile + "://" + text;
                            }
                            args[i] = new Uri(text);
                        }
                        else
                        {
                            try
                            {
                                // Convert.ChangeType uses the current culture, so "1,5" reads as
                                // 1.5 for a double under a comma-decimal culture; a failure, such
                                // as "abc" for an int, rejects this overload and the search moves
                                // on.
                                args[i] = Convert.ChangeType(arguments[i], paramType);
                            }
                            catch
                            {
                                match = false;
                                break;
                            }
                        }
                    }
                    if (match)
                    {
                        try
                        {
                            // An exception thrown by the target method or by the invocation ends
                            // the search with false.
                            object ret = method.Invoke(obj, args);
                            result = ret == null ? string.Empty : ret.ToString();
                            return true;
                        }
                        catch
                        {
                            return false;
                        }
                    }
                }
            }
            return false;
        }

		/// <summary>
		/// Reads through GetProperty and coerces: null counts as false, a bool is returned as is,
		/// and another IConvertible goes through ToBoolean, so the string "True" or a non-zero
		/// number gives true. Returns false when the property is missing or its value is not
		/// IConvertible; a conversion that fails throws.
		/// </summary>
		public bool GetBoolProperty(string name, ref bool result)
		{
			object val = null;
			if (this.GetProperty(name, ref val))
			{
				if (val == null)
				{
					result = false;
					return true;
				}
				if (val is bool)
				{
					result = (bool)val;
					return true;
				}
				else
				{
					if (val is IConvertible)
					{
						result = (val as IConvertible).ToBoolean(new CultureInfo(CultureInfo.CurrentCulture.Name));
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Null reads as DateTime.MinValue; IConvertible values go through ToDateTime with the
		/// current culture, so date strings are parsed in that culture's format. A missing property
		/// or non-convertible value returns false.
		/// </summary>
		public bool GetDateProperty(string name, ref DateTime result)
		{
			object val = null;
			if (this.GetProperty(name, ref val))
			{
				if (val == null)
				{
					result = DateTime.MinValue;
					return true;
				}
				if (val is decimal)
				{
					result = (DateTime)val;
					return true;
				}
				else
				{
					if (val is IConvertible)
					{
						result = (val as IConvertible).ToDateTime(new CultureInfo(CultureInfo.CurrentCulture.Name));
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Null reads as 0 and a decimal is returned directly; other IConvertible values convert
		/// through ToDecimal, e.g. an int 5 gives 5m and a double 2.5 gives 2.5m. A non-convertible
		/// value returns false, while a failing conversion such as the string "abc" throws.
		/// </summary>
		public bool GetNumericProperty(string name, ref decimal result)
		{
			object val = null;
			if (this.GetProperty(name, ref val))
			{
				if (val == null)
				{
					result = 0;
					return true;
				}
				if (val is decimal)
				{
					result = (decimal)val;
					return true;
				}
				else
				{
					if (val is IConvertible)
					{
						result = (val as IConvertible).ToDecimal(new CultureInfo(CultureInfo.CurrentCulture.Name));
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Any found property succeeds: null becomes the empty string and non-strings use ToString,
		/// so a double 2.5 gives its current-culture text.
		/// </summary>
		public bool GetStrProperty(string name, ref string str)
		{
			object val = null;
			if (this.GetProperty(name, ref val))
			{
				if (val == null)
				{
					str = string.Empty;
				}
				else
				{
					if (val is string)
					{
						str = val as string;
					}
					else
					{
						str = val.ToString();
					}
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Each setter hands its value to SetProperty, which converts it to the target property's
		/// type; SetBoolProperty thus takes text such as "true".
		/// </summary>
		public bool SetBoolProperty(string name, string value)
		{
			return this.SetProperty(name, value);
		}

		public bool SetDateProperty(string name, DateTime value)
		{
			return this.SetProperty(name, value);
		}

		public bool SetNumericProperty(string name, decimal value)
		{
			return this.SetProperty(name, value);
		}

		public bool SetStrProperty(string name, string value)
		{
			return this.SetProperty(name, value);
		}
		#endregion

        /// <summary>
        /// Binds the content's property to the host's property of the same name, with the host as
        /// source, so font changes on the host flow to the child. Skipped when the content is not a
        /// FrameworkElement or already has a local value for the property, so explicit settings on
        /// the child are left in place.
        /// </summary>
        private void BindProperty(DependencyProperty property)
        {
            
            if (Content != null && Content is FrameworkElement && (Content as FrameworkElement).ReadLocalValue(property)==DependencyProperty.UnsetValue)
            {
                Binding binding = new Binding(property.Name);
                binding.Source = this;
                (Content as FrameworkElement).SetBinding(property, binding);
            }
        }

		#region Property Access

        /// <summary>
        /// Walks a dotted path one segment at a time over public properties of each object's
        /// runtime type, e.g. "Document.Title" reads obj.Document and returns the PropertyInfo for
        /// Title. On success obj is left pointing at the object that owns the final property, ready
        /// for GetValue or SetValue. Returns null when a segment is not found or an intermediate
        /// value is null.
        /// </summary>
        private System.Reflection.PropertyInfo GetPropertyInfo(string name, ref object obj)
        {
            string[] parts = name.Split('.');
            for (int i = 0; obj != null && i < parts.Length; i++)
            {
                Type type = obj.GetType();
                PropertyInfo prop = type.GetProperty(parts[i]);
                if (prop == null)
                {
                    return null;
                }
                if (i == parts.Length - 1)
                {
                    return prop;
                }
                obj = prop.GetValue(obj, null);

            }
            return null;
        }

        /// <summary>
        /// Records the requested visibility, then applies it to the content: a nested
        /// INativeControl handles it itself, while a WebBrowser or WindowsFormsHost is shown or
        /// collapsed directly. Collapsed rather than Hidden, so they also give up their layout
        /// space.
        /// </summary>
        public void SetNativeControlVisible(bool visible)
        {
            object obj = Content;
            AreNativeControlsVisible = visible;
            if (obj != null)
            {
                if (obj is INativeControl)
                {
                    (obj as INativeControl).SetNativeControlVisible(visible);
                }
                else if (obj is System.Windows.Controls.WebBrowser)
                {
                    (obj as System.Windows.Controls.WebBrowser).Visibility = visible ? Visibility.Visible : Visibility.Collapsed;
                }
                else if (obj is System.Windows.Forms.Integration.WindowsFormsHost)
                {
                    (obj as System.Windows.Forms.Integration.WindowsFormsHost).Visibility = visible ? Visibility.Visible : Visibility.Collapsed;
                }

            }
            
        }

        /// <summary>
        /// Collects routed events registered for the element's runtime type and each base type,
        /// stopping after UIElement, so a Button yields the events owned by Button, ButtonBase,
        /// ContentControl, Control, FrameworkElement and UIElement. The loop ends because every
        /// UIElement-derived type reaches UIElement through its base types.
        /// </summary>
        private List<RoutedEvent> GetRoutedEvents(UIElement element)
        {
            List<RoutedEvent> list = new List<RoutedEvent>();
            Type type = element.GetType();
            while (true)
            {
                // Types that register no routed events yield null, which is skipped.
                RoutedEvent[] events = EventManager.GetRoutedEventsForOwner(type);
                if (events != null)
                {
                    list.AddRange(events);
                }
                if (type == typeof(UIElement))
                {
                    break;
                }
                type = type.BaseType;
            }
            return list;
        }

        /// <summary>
        /// Looks the name up on the content first; only when the content has no such public
        /// property and is a WindowsFormsHost is its Windows Forms child tried, so a property
        /// present on the WindowsFormsHost itself is always read from the host.
        /// </summary>
        private bool GetProperty(string name, ref object value)
        {
            if (Content != null)
            {
                if (GetProperty(Content, name, ref value))
                {
                    return true;
                }
                else
                {
                    if (Content is System.Windows.Forms.Integration.WindowsFormsHost)
                    {
                        System.Windows.Forms.Integration.WindowsFormsHost host = Content as System.Windows.Forms.Integration.WindowsFormsHost;
                        if (host.Child != null && GetProperty(host.Child, name, ref value))
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Takes a single property name, without the dotted paths of GetPropertyInfo; a missing
        /// property gives false, while an exception thrown by the getter propagates to the caller.
        /// </summary>
        private static bool GetProperty(object obj, string name, ref object value) 
		{
			Type objType = obj.GetType();
			PropertyInfo property = objType.GetProperty(name);
            if (property == null)
            {
                return false;
            }
			value =  property.GetValue(obj, null);
			return true;
		}

        /// <summary>
        /// Same order as GetProperty: the content first, then a WindowsFormsHost's child when the
        /// content has no such property or setting it failed.
        /// </summary>
        private bool SetProperty(string name, object value)
        {
            if (Content != null)
            {
                if (SetProperty(Content, name, value))
                {
                    return true;
                }
                else
                {
                    if (Content is System.Windows.Forms.Integration.WindowsFormsHost)
                    {
                        System.Windows.Forms.Integration.WindowsFormsHost host = Content as System.Windows.Forms.Integration.WindowsFormsHost;
                        if (host.Child != null && SetProperty(host.Child, name, value))
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Converts the value toward the property's type in stages and then assigns it, returning
        /// false when the property is missing or any stage or the final assignment throws.
        /// </summary>
        private static bool SetProperty(object obj, string name, object value)
        {
            Type objType = obj.GetType();
            PropertyInfo property = objType.GetProperty(name);
            try
            {
                if (property != null)
                {
                    Type type = property.PropertyType;
                    // TypeConverter attributes declared on the property, inherited ones included,
                    // drive the converter stage below; the candidate constructor is looked up from
                    // the value's original type, before any conversion.
                    object[] attributes = property.GetCustomAttributes(typeof(System.ComponentModel.TypeConverterAttribute), true);
                    ConstructorInfo info = value == null ? null : type.GetConstructor(new Type[] { value.GetType() });
                    if (value != null && value is IConvertible)
                    {
                        try
                        {
                            // First stage: IConvertible.ToType with the current culture, e.g. the
                            // string "42" becomes an int 42 for an int property and "true" a bool;
                            // if it throws, the original value is kept for the later stages.
                            value = (value as IConvertible).ToType(type, new CultureInfo(CultureInfo.CurrentCulture.Name));
                        }
                        catch
                        {
                        }
                    }
                    // Second stage, only when the value still does not fit and the property has a
                    // TypeConverter attribute: the converter is created by its type name in the
                    // first loaded assembly that can create it, and applied if it accepts the
                    // value's type. A converter that cannot handle the value leaves it unchanged,
                    // so the final assignment then throws and the method returns false.
                    if (value != null && !type.IsAssignableFrom(value.GetType()) && attributes.Length > 0)
                    {
                        System.ComponentModel.TypeConverterAttribute conv = attributes[0] as System.ComponentModel.TypeConverterAttribute;
                        string convName = conv.ConverterTypeName;
                        foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                        {
                            try
                            {
                                // Type.GetType turns the assembly-qualified name stored in the
                                // attribute into a full name CreateInstance can use per assembly;
                                // if it cannot resolve it, the raw name is tried instead.
                                System.ComponentModel.TypeConverter typeConv = assembly.CreateInstance(Type.GetType(convName)?.FullName ?? convName) as System.ComponentModel.TypeConverter;
                                if (typeConv != null)
                                {
                                    if (typeConv.CanConvertFrom(value.GetType()))
                                    {
                                        value = typeConv.ConvertFrom(value);
                                    }
                                    break;
                                }
                            }
                            catch
                            {
                            }

                        }
                    }
                    else if (value is string && type == typeof(System.Windows.Media.Brush))
                    {
                        // Brush properties take color text such as "Red" or "#FF0000" through
                        // BrushConverter.
                        value = new System.Windows.Media.BrushConverter().ConvertFromString(value as string) as System.Windows.Media.Brush;
                    }
                    else if (value is string && type == typeof(System.Uri))
                    {
                        string text = value as string;
                        int index = text.IndexOf("://");
                        // Same path resolution as for Uri method arguments in InvokeMethod.
                        if (index == -1 && text.IndexOf(":") == -1 && !text.StartsWith("/"))
                        {
                            string path = System.Windows.Forms.Application.ExecutablePath;
                            string directoryName = System.IO.Path.GetDirectoryName(path);

                            text = Uri.UriSchemeFile + "://" + directoryName + "/" + text;
                        }
                        else if (index == -1)
                        {
                            text = Uri.UriSchemeFile + "://" + text;
                        }
                        value = new Uri(text);
                    }
                    else if (!type.IsAssignableFrom(value.GetType()) && info != null)
                    {
                        // Last stage: a constructor on the property type taking the original
                        // value's type is called with the current value.
                        value = info.Invoke(new object[] { value });
                    }
                    // A value still not assignable makes SetValue throw, which the catch below
                    // turns into false.
                    property.SetValue(obj, value, null);

                    return true;
                }
            }
            catch
            {

            }
            return false;
        }
		#endregion
        /// <summary>
        /// Adapts a CLR event of any delegate type to the host's OnWPF hook. A small method is
        /// generated per event whose signature matches the event's delegate plus an extra first
        /// parameter for the wrapper; binding that parameter to the wrapper yields a delegate of
        /// the exact handler type that ignores the event's arguments and calls WPFEvent.
        /// </summary>
        public class WPFEventWrapper
        {
            /// <summary>
            /// Resolved once for all wrappers; each generated method calls it directly.
            /// </summary>
            static internal readonly MethodInfo EventCallback;
            private string eventName;
            private string controlName;
            private WPFHost host;
            internal Delegate Handler;
            static WPFEventWrapper()
            {
                EventCallback = typeof(WPFEventWrapper).GetMethod("WPFEvent", BindingFlags.Instance | BindingFlags.Public);
            }
            internal WPFEventWrapper(EventInfo eventInfo, string controlName, WPFHost host)
            {
                this.eventName = eventInfo.Name;
                this.controlName = controlName;
                this.host = host;
                Type delegateType = eventInfo.EventHandlerType;
                MethodInfo invokeMethod = delegateType.GetMethod("Invoke");
                ParameterInfo[] parameters = invokeMethod.GetParameters();
                Type[] parameterTypes = new Type[parameters.Length + 1];
                for (int i = 0; i < parameters.Length; i++)
                {
                    // Slot 0 is reserved for the wrapper instance and the delegate's own
                    // parameters shift right by one, e.g. (object, EventArgs) becomes
                    // (WPFEventWrapper, object, EventArgs).
                    parameterTypes[i + 1] = parameters[i].ParameterType;
                }
                parameterTypes[0] = typeof(WPFEventWrapper);
                // Owning the dynamic method by WPFEventWrapper gives it access to that type's
                // members; the return type is copied from the delegate so the signature matches.
                DynamicMethod method = new DynamicMethod("WPFEvent", invokeMethod.ReturnType, parameterTypes, typeof(WPFEventWrapper));
                ILGenerator generator = method.GetILGenerator();
                // The body loads the wrapper (argument 0), calls WPFEvent on it and returns; the
                // event's own arguments are never read.
                generator.Emit(OpCodes.Ldarg_0);
                generator.Emit(OpCodes.Call, EventCallback);
                generator.Emit(OpCodes.Ret);
                // CreateDelegate with a target closes over the first parameter, so the resulting
                // delegate has exactly the event's handler signature.
                this.Handler = method.CreateDelegate(delegateType, this);
            }

            /// <summary>
            /// Runs OnWPF on the host's dispatcher thread, so events raised on other threads still
            /// reach it on the UI thread, and Invoke blocks the raising thread until OnWPF returns.
            /// The handled and cancelled outputs have no event args to act on and are dropped.
            /// </summary>
            public void WPFEvent()
            {
                bool handled = false;
                bool cancelled = false;

                this.host.Dispatcher.Invoke(new Action(delegate
                {
                    this.host.OnWPF(this.eventName, this.controlName, ref handled, ref cancelled);
                }),null);


            }
        }

        #region IControl Members

        /// <summary>
        /// Explicit implementation mapping IControl's tooltip onto the WPF ToolTip property.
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
        #endregion


        #region FrameworkElement Members

        public string BaseTypeName
        {
            get;
            set;
        }

        #endregion

        #region IControl Members


        /// <summary>
        /// StatusText, FontUnderline and FontStrikethrough are only stored; nothing in this class
        /// applies them to the content.
        /// </summary>
        public string StatusText
        {
            get;
            set;
        }

        public bool FontUnderline
        {
            get;
            set;
        }

        public bool FontStrikethrough
        {
            get;
            set;
        }

        /// <summary>
        /// Position, size, enabled state, font, text and visibility delegate to Utils with this
        /// host as the element.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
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

        [System.ComponentModel.Browsable(false)]
        public ControlList Controls
        {
            get
            {
                return this.controls;
            }
        }
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverterAttribute(typeof(System.Drawing.ColorConverter))]
        public Color BackColor
        {
            get
            {
                // Returns the last color assigned here; Color.Empty, the default, means none has
                // been, and the color is then read back through Utils.
                if (!this.backColor.IsEmpty)
                {
                    return this.backColor;
                }
                return Utils.GetBackColor(this);
            }
            set
            {
                this.backColor = value;
                Utils.SetBackColor(this, value);
            }
        }
        [System.ComponentModel.Browsable(false)]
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
        [System.ComponentModel.Browsable(false)]
        public bool Focused
        {
            get;
            set;
        }
        [System.ComponentModel.Browsable(false)]
        public Font Font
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
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverterAttribute(typeof(System.Drawing.ColorConverter))]
        public Color ForeColor
        {
            get
            {
                // Same fallback as BackColor.
                if (!this.foreColor.IsEmpty)
                {
                    return this.foreColor;
                }
                return Utils.GetForeColor(this);
            }
            set
            {
                this.foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        public string InternalName { get; set; }
        /// <summary>
        /// No native window backs this control, so the handle is always zero.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public IntPtr Handle
        {
            get
            {
                return new IntPtr(0);
            }
        }
        [System.ComponentModel.Browsable(false)]
        public bool IsDisposed
        {
            get;
            set;
        }
        [System.ComponentModel.Browsable(false)]
        public double Left
        {
            get
            {
                return Utils.GetLeft(this);
            }
            set
            {
                Utils.SetLeft(this, value);
            }
        }
        [System.ComponentModel.Browsable(false)]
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
        /// <summary>
        /// Found by Form.FindForm starting from this host.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public Form ParentForm
        {
            get
            {
                return this.FindForm();
            }
        }
        [System.ComponentModel.Browsable(false)]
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
        [System.ComponentModel.Browsable(false)]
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
        [System.ComponentModel.Browsable(false)]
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
        [System.ComponentModel.Browsable(false)]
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
        [System.ComponentModel.Browsable(false)]
        public double Top
        {
            get
            {
                return Utils.GetTop(this);
            }
            set
            {
                Utils.SetTop(this, value);
            }
        }
        [System.ComponentModel.Browsable(false)]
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

        /// <summary>
        /// Starts a WPF drag-and-drop with this host as the source; DragDrop.DoDragDrop blocks
        /// until the operation completes.
        /// </summary>
        public void DoDragDrop(object value, DragDropEffects effects)
        {
            System.Windows.DragDrop.DoDragDrop(this, value, effects);
        }

        /// <summary>
        /// Disposal only sets IsDisposed; nothing is released.
        /// </summary>
        public void Dispose()
        {
            this.IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        /// <summary>
        /// Hide and Show go through Visible, and so through Utils.SetVisible.
        /// </summary>
        public void Hide()
        {
            this.Visible = false;
        }

        /// <summary>
        /// Invalidate, SetStyle, Refresh and Update keep the IControl surface but do nothing.
        /// </summary>
        public void Invalidate()
        {
        }

        public void Select()
        {
            Utils.Select(this);
        }

        protected void SetStyle(ControlStyles flag, bool value)
        {
        }

        public void Refresh()
        {
        }

        public void Show()
        {
            this.Visible = true;
        }

        public void Update()
        {
        }

        /// <summary>
        /// Virtual hooks with empty bodies for derived classes to override; nothing in this class
        /// calls them.
        /// </summary>
        public virtual void OnClick(EventArgs e)
        {
        }

        public virtual void OnDragDrop(DragEventArgs arg)
        {
        }

        public virtual void OnDragEnter(DragEventArgs arg)
        {
        }

        public virtual void OnDragLeave(DragEventArgs arg)
        {
        }

        public virtual void OnDragOver(DragEventArgs arg)
        {
        }

        public virtual void OnDragStart(DragEventArgs arg)
        {
        }

        public virtual void OnGotFocus(EventArgs arg)
        {
        }

        public virtual void OnEnter(EventArgs arg)
        {
        }

        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
        {
        }

        public virtual void OnLeave(EventArgs arg)
        {
        }

        public virtual void OnLostFocus(EventArgs arg)
        {
        }

        public virtual void OnKeyDown(KeyEventArgs args)
        {
        }

        public virtual void OnKeyPress(KeyEventArgs args)
        {
        }

        public virtual void OnKeyUp(KeyEventArgs args)
        {
        }

        public virtual void OnMouseDown(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseEnter(EventArgs arg)
        {
        }

        public virtual void OnMouseMove(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseUp(MouseEventArgs arg)
        {
        }

        public virtual void OnDoubleClick(EventArgs arg)
        {
        }


        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
        {
        }

        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args)
        {
        }



        #endregion
    }
}
