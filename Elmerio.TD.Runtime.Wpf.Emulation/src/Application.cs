/*
 * Provides static application-level services for WPF controls: theme switching, resource and XAML
 * loading, field and handler wiring for loaded XAML, a timing log, a print dialog wrapper and a
 * padding type converter. A theme name goes through the Theme setter, which matches it against the
 * themes table and rebuilds one merged resource dictionary from packed XAML files. The setter then
 * switches the Actipro and Telerik themes to the entry's values. InitializeStyle records which
 * ancestor type lent its style to each control type that had none, and the Theme setter re-reads
 * those mappings so borrowed styles follow a switch. Resource streams are searched in a fixed
 * order: named resources, packed application resources, packed resources of this assembly, then
 * files on disk.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Globalization;
using System.Linq.Expressions;
using System.Management.Instrumentation;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Resources;

using Elmerio.TD.GraphicsServer;
using Timer = System.Windows.Threading.DispatcherTimer;
using ActiproSoftware.Windows.Themes;
using Elmerio.TD.Runtime.i18n;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// All members are static, so the current theme, the merged theme dictionary, the style
    /// mappings and the log are shared process-wide; the theme members work through
    /// System.Windows.Application.Current.
    /// </summary>
    public class Application
    {
        /// <summary>
        /// One Log call: its text and the time elapsed since the previous call.
        /// </summary>
        internal struct LogEntry {
            internal string text;
            internal Duration duration;
        }

        const bool useWindowsThemes = true;
		static string theme = null;
        /// <summary>
        /// Last value given to ThemeNumber, kept as given even when out of range; -1 until set.
        /// </summary>
        static int themeNumber = -1;
		/// <summary>
		/// Index into themes of the last resolved theme; -1 until the Theme setter first finds a
		/// match, and read by IsAeroTheme and IsWindowsTheme.
		/// </summary>
		private static int themeIndex = -1;
		/// <summary>
		/// Created on the first theme switch and merged once into the application's resources;
		/// later switches empty and refill its merged dictionaries, so the previous theme's files
		/// drop out without touching other application resources.
		/// </summary>
		static ResourceDictionary themeResources;
        /// <summary>
        /// Maps a control type that had no style of its own to the ancestor type whose style it was
        /// given, so the Theme setter can re-resolve that style after a switch.
        /// </summary>
        private static IDictionary<Type, Type> styleMappings = new Dictionary<Type, Type>();
        private static List<LogEntry> log = new List<LogEntry>();
        /// <summary>
        /// Time of the last Log call; only meaningful once log has an entry.
        /// </summary>
        private static DateTime lastLogTime;

        /// <summary>
        /// Runs before any other member of this class is used, so Strings.Culture is set from the
        /// current culture before any theme or log call.
        /// </summary>
        static Application() {
            IsKaxaml = false;
            Strings.Culture = CultureInfo.CurrentCulture;
        }

        /// <summary>
        /// The duration is the time since the previous call, and zero for the first entry; e.g.
        /// calls at 0 ms and 40 ms store durations 0 and 40 ms. The Theme setter uses it to bracket
        /// a theme switch.
        /// </summary>
        public static void Log(String text) {
            Duration duration;
            if (log.Count == 0) {
                duration = new Duration(new TimeSpan(0L));
            } else {
                duration = new Duration(DateTime.Now - lastLogTime);
            }
            lastLogTime = DateTime.Now;
            LogEntry entry = new LogEntry();
            entry.duration = duration;
            entry.text = text;
            log.Add(entry);
        }

        /// <summary>
        /// Per-control resource files loaded in this order for the full themes; LoadResources
        /// resolves each name under the resources folder of this assembly, and files that fail to
        /// load are skipped.
        /// </summary>
        static string[] allResources = new string[] {
            "Button.xaml",
            "CheckBox.xaml",
            "RadioButton.xaml",
            "ComboBox.xaml",
            "GroupBox.xaml",
            "TabControl.xaml",
            "TextBox.xaml",
            "TreeView.xaml",
            "ListBox.xaml",
            "ListView.xaml",
            "ScrollViewer.xaml",
            "ToolBar.xaml",
            "StatusBar.xaml",
            "Window.xaml",
            "Ribbon.xaml",
            "extrabutton.xaml",
            "extratextbox.xaml",
            "tabcontrolcolors.xaml",
            "optionbutton.xaml",
            "picturebox.xaml",
            "gauge.xaml"
        };

        /// <summary>
        /// Smaller file set for entries that also carry a WindowsTheme file, which the Theme setter
        /// loads after these.
        /// </summary>
        static string[] windowsResources = new string[] {
            "extrabutton.xaml",
            "CheckBox.xaml",
            "combobox.xaml",
            "extratextbox.xaml",
            "ListView.xaml",
            "GroupBox.xaml",
            "ToolBar.xaml",
            "Ribbon.xaml",
            "tabcontrolcolors.xaml",
            "RadioButton.xaml",
            "gauge.xaml"
        };

        /// <summary>
        /// File set used by the internal entries, i.e. those marked IsInternal in themes.
        /// </summary>
        static string[] aeroRresources = new string[] {
            "extrabutton.xaml",
            "CheckBox.xaml",
            "combobox.xaml",
            "extratextbox.xaml",
            "ListView.xaml",
            "GroupBox.xaml",
            "ToolBar.xaml",
            "TreeView.xaml",
            "Ribbon.xaml",
            "tabcontrolcolors.xaml",
            "StatusBar.xaml",
            "TabControl.xaml",
            "ListBox.xaml",
            "RadioButton.xaml",
            "gauge.xaml"
        };


        /// <summary>
        /// Maps a ThemeNumber index to a theme name; index 0 is "None", and several indices repeat
        /// a name, so different numbers can select the same theme. A name that matches no Name in
        /// themes ends up as "None" through the Theme setter's fallback.
        /// </summary>
        static String[] SalThemes = new String[] {
            "None",
            "Office 2003",
            "XP",
            "Office 2003",
            "Office2003Nothemes",
            "Visual Studio 2005",
            "Visual Studio 2008",
            "XP",
            "Office 2007 (Release 1)",
            "Office 2007 (Release 2) Luna-Blue",
            "Office 2007 (Release 2) Obsidian",
            "Office 2007 (Release 2) Silver",
            "Office 2007 (Release 2) Luna-Blue",
            "Office 2007 (Release 2) Obsidian",
            "Office 2007 (Release 2) Silver"
        };

        /// <summary>
        /// Lookup table for the Theme setter, matched by exact Name with the first match winning.
        /// Folder picks the subfolder of shared.xaml, Actipro and Telerik name the library themes
        /// to switch to, Resources the control files, WindowsTheme an extra file under
        /// resources/windows, and IsAero the image folder. IsInternal entries are left out of
        /// Themes but stay reachable by name, e.g. through the native resolution in the setter.
        /// </summary>
        static ThemeInfo[] themes = new ThemeInfo[] {
            new ThemeInfo { Name = "Office 2010 (Release 2) Black", Folder = "Black2010", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Office_Black", Resources = allResources },
            new ThemeInfo { Name = "Office 2010 (Release 2) Silver", Folder = "Silver2010", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Office_Silver", Resources = allResources },
            new ThemeInfo { Name = "Office 2010 (Release 2) Blue", Folder = "Blue2010", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Blue, Telerik = "Office_Blue", Resources = allResources },
            new ThemeInfo { Name = "Office 2010 (Release 1)", Folder = "Office2010Rel1", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Office_Silver", Resources = allResources },
            new ThemeInfo { Name = "Office 2007 (Release 2) Silver", Folder = "Silver", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Office_Silver", Resources = allResources },
            new ThemeInfo { Name = "Office 2007 (Release 2) Obsidian", Folder = "Obsidian", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Office_Black", Resources = allResources },
            new ThemeInfo { Name = "Office 2007 (Release 2) Luna-Blue", Folder = "Blue", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Blue, Telerik = "Office_Blue", Resources = allResources },
            new ThemeInfo { Name = "Office 2007 (Release 1)", Folder = "Office2007", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Office_Silver", Resources = allResources },
            new ThemeInfo { Name = "Native Windows XP / Vista / 7", Folder = "Native", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Windows7", Resources = allResources },
            new ThemeInfo { Name = "Visual Studio 2008", Folder = "VisualStudio2008", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Metro", Resources = allResources },
            new ThemeInfo { Name = "Visual Studio 2005", Folder = "VisualStudio2005", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Metro", Resources = allResources },
            new ThemeInfo { Name = "Visual Studio 2003 (without XP theme colors)", Folder = "Office2003Nothemes", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Metro", Resources = allResources },
            new ThemeInfo { Name = "Office 2003", Folder = "Office2003", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Blue, Telerik = "Metro", Resources = allResources },
            new ThemeInfo { Name = "Office XP / Visual Studio .Net", Folder = "Office2000", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Metro", Resources = allResources },            
            new ThemeInfo { Name = "Vista", Folder = "Vista", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.NativeWindows, Telerik = "Vista", Resources = aeroRresources, IsAero = true, IsInternal = true },
            new ThemeInfo { Name = "XP", Folder = "XP", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.NativeWindows, Telerik = "Office_Blue", Resources = aeroRresources, IsInternal = true },
            new ThemeInfo { Name = "Windows 7", Folder = "Windows7", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.NativeWindows, Telerik = "Windows7", Resources = aeroRresources, IsAero = true, IsInternal = true },
            new ThemeInfo { Name = "Expression Dark", Folder = "Obsidian", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Office_Black", Resources = windowsResources, WindowsTheme = "expressiondark.xaml" },
            new ThemeInfo { Name = "Expression Light", Folder = "ExpressionLight", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Silver, Telerik = "Office_Black", Resources = windowsResources, WindowsTheme = "expressionlight.xaml" },
            new ThemeInfo { Name = "Shiny Blue", Folder = "ShinyBlue", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Office_Blue", Resources = windowsResources, WindowsTheme = "shinyblue.xaml" },
            new ThemeInfo { Name = "Shiny Red", Folder = "ShinyRed", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Summer", Resources = windowsResources, WindowsTheme = "shinyred.xaml" },
            new ThemeInfo { Name = "Bureau Blue", Folder = "BureauBlue", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Office_Blue", Resources = windowsResources, WindowsTheme = "BureauBlue.xaml" },
            new ThemeInfo { Name = "Bureau Black", Folder = "BureauBlack", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Office_Black", Resources = windowsResources, WindowsTheme = "BureauBlack.xaml" },
            new ThemeInfo { Name = "Whistler Blue", Folder = "WhistlerBlue", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.Office2010Black, Telerik = "Office_Blue", Resources = windowsResources, WindowsTheme = "whistlerblue.xaml" },            
            new ThemeInfo { Name = "Office 2000", Folder = "Office2000", Actipro = ActiproSoftware.Windows.Themes.CommonThemeName.NativeWindows, Telerik = "Metro", Resources = aeroRresources, IsInternal = true },
        };

        /// <summary>
        /// Images loaded for each theme; each is stored under its file name without extension, e.g.
        /// TreeExpandedImage.gif under "TreeExpandedImage".
        /// </summary>
        static string[] themeImages = new string[] {
            "TreeExpandedImage.gif",
            "TreeCollapsedImage.gif",
            "TreeExpandedRolloverImage.gif",
            "TreeCollapsedRolloverImage.gif",
        };

        /// <summary>
        /// Overload for callers that do not need the URI reported by the full lookup.
        /// </summary>
        internal static Stream GetResourceStream(string path) {
            Uri uri;
            return GetResourceStream(path, out uri);
        }

		public static String[] CommandArgs { get; set; }

        public static void EnableVisualStyles() {
            // do nothing
        }

        /// <summary>
        /// Gives the element's type an application-level style borrowed from an ancestor when no
        /// style is keyed on the type itself. If no theme is set yet, setting "None" first loads
        /// one so there are styles to find. Example: a class in another namespace deriving from
        /// this library's Button, which derives from the WPF Button, borrows the library Button
        /// style, or failing that the WPF Button style.
        /// </summary>
        public static void InitializeStyle(FrameworkElement element) {
            if (string.IsNullOrEmpty(theme) && System.Windows.Application.Current != null) {
                Application.Theme = "None";
            }
            if (System.Windows.Application.Current != null) {
                Type elementType = element.GetType();
                Object style = System.Windows.Application.Current.TryFindResource(elementType);
                if (style == null) {
                    Type baseType = elementType;
                    // Climb to the nearest type whose namespace starts with this library's
                    // namespace; a hierarchy with no such type gets no style and the method
                    // returns.
                    while (!baseType.Namespace.StartsWith("Elmerio.TD.Runtime.Wpf.Emulation")) {
                        if (baseType.BaseType == null) {
                            return;
                        }

                        baseType = baseType.BaseType;
                    }

                    // A lookup error leaves style null, so the climb to the nearest System.* type
                    // below still runs.
                    try {
                        style = System.Windows.Application.Current.TryFindResource(baseType);
                    } catch { }
                    if (style == null) {
                        while (!baseType.Namespace.StartsWith("System.")) {
                            baseType = baseType.BaseType;
                        }

                        style = System.Windows.Application.Current.TryFindResource(baseType);
                    }
                    // Only Style objects are stored; the mapping lets a later theme switch replace
                    // this entry with the new theme's style for baseType.
                    if (style != null && style is Style) {
                        System.Windows.Application.Current.Resources.Add(elementType, style);
                        styleMappings[elementType] = baseType;
                    }
                }
            }
        }

        /// <summary>
        /// Reads from this assembly's AeroImages folder for IsAero themes and StandardImages
        /// otherwise; any failure returns null so the caller leaves that key out.
        /// </summary>
        private static System.Windows.Media.ImageSource GetThemeImage(ThemeInfo theme, string path) {
            try {
                string directory = theme.IsAero ? "AeroImages" : "StandardImages";
                Uri uri = new Uri("pack://application:,,,/Elmerio.TD.Runtime.Wpf.Emulation;component/resources/" + directory + "/" + path, UriKind.RelativeOrAbsolute);
                StreamResourceInfo s = System.Windows.Application.GetResourceStream(uri);
                return Utils.GetImageSource(s.Stream);
            } catch (Exception) {
                return null; // return null to not add image
            }
        }

        /// <summary>
        /// Turns a NamedResourceManager result into a stream: System.Drawing images are saved in
        /// their own raw format, icons through Icon.Save, and a Stream is returned as the same
        /// object. A null result, any other type or any exception gives false.
        /// </summary>
        internal static bool TryGetNamedResourceStream(String path, out Stream stream) {
            stream = null;
            try {
                Object resource = NamedResourceManager.GetNamedResource(path);
                if (resource != null) {
                    if (resource is System.Drawing.Image) {
                        // Images and icons are written into a new MemoryStream; its position is
                        // reset to the start of the data.
                        stream = new MemoryStream();
                        System.Drawing.Image image = resource as System.Drawing.Image;
                        image.Save(stream, image.RawFormat);
                        stream.Position = 0;
                        return true;
                    }
                    if (resource is Icon) {
                        stream = new MemoryStream();
                        Icon icon = resource as Icon;
                        icon.Save(stream);
                        stream.Position = 0;
                        return true;
                    }
                    if (resource is Stream) {
                        stream = resource as Stream;
                        return true;
                    }
                }

            } catch { }
            return false;
        }

        /// <summary>
        /// Returns the first hit from: named resources, a packed resource of the application's
        /// assembly, a packed resource of this assembly, then a file on disk. After a
        /// named-resource hit uri stays null; otherwise it holds the last pack URI built, even when
        /// the stream came from a file.
        /// </summary>
        internal static Stream GetResourceStream(string path, out Uri uri) {
            uri = null;
            Stream stream;
            if (TryGetNamedResourceStream(path, out stream)) {
                return stream;
            }

            // first try same assembly
            try {
                // A packed resource that does not exist throws, which moves the search on to the
                // next source.
                uri = new Uri("pack://application:,,,/" + path, UriKind.RelativeOrAbsolute);
                StreamResourceInfo s = System.Windows.Application.GetResourceStream(uri);
                stream = s.Stream;
                return s.Stream;
            } catch { }

            // next try this assembly
            try {
                uri = new Uri("pack://application:,,,/Elmerio.TD.Runtime.Wpf.Emulation;component/" + path, UriKind.RelativeOrAbsolute);
                StreamResourceInfo s = System.Windows.Application.GetResourceStream(uri);
                stream = s.Stream;
                return s.Stream;
            } catch { }

            // next try relative file
            try {
                // Candidate order: the path as given, then next to the executable, then each
                // directory of the Path variable; after the loop file holds the last candidate
                // tried, so the Exists check below decides. Any exception during the search falls
                // through to the rooted-path retry.
                string file = path;
                if (!File.Exists(file)) {
                    file = System.Windows.Forms.Application.StartupPath + "\\" + path;
                }
                if (!File.Exists(file)) {
                    string paths = Environment.GetEnvironmentVariable("Path");
                    foreach (string dir in paths.Split(';')) {
                        file = dir + "\\" + path;
                        if (File.Exists(file)) {
                            break;
                        }
                    }
                }
                if (File.Exists(file)) {
                    // The whole file is copied into a MemoryStream in 2048-byte chunks so the file
                    // handle is closed on return; FileShare.ReadWrite lets it be read while
                    // another process has it open for writing.
                    using (var input = new BufferedStream(new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))) {
                        const int size = 2048;
                        byte[] bytes = new byte[size];
                        stream = new MemoryStream();
                        int numBytes;
                        while ((numBytes = input.Read(bytes, 0, size)) != 0) {
                            stream.Write(bytes, 0, numBytes);
                        }
                        stream.Position = 0;
                        input.Close();
                        return stream;
                    }
                }
            } catch { }

            // A rooted path that matched nothing is retried by file name alone, e.g. a path ending
            // in logo.png becomes "logo.png"; a bare file name is not rooted, so this recurses at
            // most once.
            if (Path.IsPathRooted(path)) {
                return GetResourceStream(Path.GetFileName(path), out uri);
            }

            return null;
        }

        /// <summary>
        /// Loads a XAML file of this assembly as the control's content, then wires its named
        /// elements to fields and handlers of type through ConnectXaml. The file must exist in this
        /// assembly; lookup and parse errors propagate to the caller.
        /// </summary>
        internal static void LoadXaml(ContentControl userControl, Type type, string xamlName) {

            Uri uri = new Uri("/Elmerio.TD.Runtime.Wpf.Emulation;component/" + xamlName, UriKind.Relative);
            StreamResourceInfo s = System.Windows.Application.GetResourceStream(uri);
            UIElement contentsGrid = System.Windows.Markup.XamlReader.Load(s.Stream) as UIElement;
            userControl.Content = contentsGrid;

            ConnectXaml(userControl, type, contentsGrid);
        }

        /// <summary>
        /// Same load without a host or wiring; returns null when the root element is not a
        /// UIElement.
        /// </summary>
        internal static UIElement LoadXaml(string xamlName) {
            Uri uri = new Uri("/Elmerio.TD.Runtime.Wpf.Emulation;component/" + xamlName, UriKind.Relative);
            StreamResourceInfo s = System.Windows.Application.GetResourceStream(uri);
            return System.Windows.Markup.XamlReader.Load(s.Stream) as UIElement;
        }

        /// <summary>
        /// For each element with a Name, assigns it to the non-public instance field of that name
        /// on type and hooks a method of userControl by naming convention: a Button named ok gets
        /// okClick for Click, a ComboBox or TextBox named city gets cityChanged. A field that does
        /// not exist is skipped; a method that is absent or has a different signature throws inside
        /// the try, leaving the field set but no handler.
        /// </summary>
        private static void ConnectXaml(ContentControl userControl, Type type, UIElement element) {
            if (element is FrameworkElement) {
                string name = (element as FrameworkElement).Name;
                if (!string.IsNullOrEmpty(name)) {
                    FieldInfo field = type.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic);
                    try {
                        if (field != null) {
                            field.SetValue(userControl, element);
                        }
                        if (element is System.Windows.Controls.Button) {
                            element.AddHandler(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, Delegate.CreateDelegate(typeof(RoutedEventHandler), userControl, name + "Click"));
                        } else if (element is System.Windows.Controls.ComboBox) {
                            element.AddHandler(System.Windows.Controls.Primitives.Selector.SelectionChangedEvent, Delegate.CreateDelegate(typeof(RoutedEventHandler), userControl, name + "Changed"));
                        } else if (element is System.Windows.Controls.TextBox) {
                            element.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, Delegate.CreateDelegate(typeof(RoutedEventHandler), userControl, name + "Changed"));
                        }
                    } catch { }
                }

            }
            // Descends into panel children, the UIElement items of an ItemsControl and a
            // decorator's child; content of other hosts, such as a ContentControl, is not visited,
            // so named elements inside it are not wired.
            if (element is System.Windows.Controls.Panel) {
                System.Windows.Controls.Panel panel = element as System.Windows.Controls.Panel;
                foreach (UIElement child in panel.Children) {
                    ConnectXaml(userControl, type, child);
                }
            } else if (element is ItemsControl) {
                ItemsControl itemsControl = element as ItemsControl;
                foreach (Object child in itemsControl.Items) {
                    if (child is UIElement) {
                        ConnectXaml(userControl, type, child as UIElement);
                    }
                }
            } else if (element is Decorator) {
                // A decorator without a child passes null, which matches none of the checks above
                // and returns at once.
                ConnectXaml(userControl, type, (element as Decorator).Child);
            }
        }

        /// <summary>
        /// Loads a compiled resource dictionary from this assembly's resources folder; returns null
        /// when loading fails or the result is not a ResourceDictionary, so callers can skip that
        /// file.
        /// </summary>
        private static System.Windows.ResourceDictionary LoadResources(string name) {

            // load resource
            Uri uri = null;
            ResourceDictionary resources = null;
            try{
                uri = new Uri("/Elmerio.TD.Runtime.Wpf.Emulation;component/resources/" + name, UriKind.Relative);
                resources = System.Windows.Application.LoadComponent(uri) as ResourceDictionary;
            } catch { }
            if (resources != null) {
                resources.Source = uri;
            }
            return resources;
        }

        /**
         * Should the default WindowMenu be converted to a RibbonBar?
         */
        public static bool MenuBarAsRibbonBar { get; set; }

        /// <summary>
        /// False until a theme has been resolved, then the IsAero flag of that table entry.
        /// </summary>
        public static bool IsAeroTheme {
			get { return ((themeIndex != -1) && themes[themeIndex].IsAero); }
        }

        public static bool IsKaxaml { get; set; }

        /// <summary>
        /// True when the resolved table entry carries an extra file for resources/windows.
        /// </summary>
        public static bool IsWindowsTheme {
			get { return ((themeIndex != -1) && !string.IsNullOrEmpty(themes[themeIndex].WindowsTheme)); }
        }

        /// <summary>
        /// Setting resolves the name to a table entry, rebuilds the merged theme dictionary,
        /// switches the Actipro and Telerik themes and refreshes borrowed styles. Setting the value
        /// already stored does nothing, so null while no theme is set is also a no-op.
        /// </summary>
        public static string Theme {
            get {
                return theme;
            }
            set {
                if (!Object.Equals(value, theme)) {
                    Application.Log("Start setting theme");
                    System.Windows.Application app = System.Windows.Application.Current;
                    ThemeInfo themeInfo = null;
                    string themeName;
                    // An empty value or the native name resolves by OS version: major below 6
                    // picks "XP", 6.1 with build above 7100 picks "Windows 7", anything else picks
                    // "Vista". Only themeName is used for the lookup; theme later stores the value as
                    // given, so the getter returns the caller's string.
                    if (string.IsNullOrEmpty(value) || value.Equals("Native Windows XP / Vista / 7")) {
                        Version v = Environment.OSVersion.Version;
                        if (v.Major < 6) {
                            themeName = "XP";
                        } else if ((v.Major == 6) && (v.Minor == 1) && (v.Build > 7100)) {
                            themeName = "Windows 7";
                        } else {
                            themeName = "Vista";
                        }
                    } else if (value.Equals("None")) {
                        themeName = "Office 2007 (Release 2) Luna-Blue";
                    } else {
                        themeName = value;
                    }
					// Exact, case-sensitive match against the table names; themeIndex changes only
					// when a match is found.
					for (int i = 0; i < themes.Length; i++) {
						if (themeName == themes[i].Name) {
							themeIndex = i;
							themeInfo = themes[i];
							break;
						}
					}
                    // An unknown name falls back to "None", which always maps to a table entry, so
                    // the recursion ends after one level. If "None" is already stored, the
                    // fallback does nothing and the current theme stays.
                    if (themeInfo == null) {
                        Theme = "None";
                        return;
                    }

					// Load resources
					if (themeResources == null) {
                        themeResources = new System.Windows.ResourceDictionary();
		                app.Resources.MergedDictionaries.Add(themeResources);
                    } else {
                        // Removes the previous theme's dictionaries one by one; themeResources
                        // itself stays merged in the application.
                        while (themeResources.MergedDictionaries.Count > 0) {
                            themeResources.MergedDictionaries.RemoveAt(0);
                        }
                    }

					// shared.xaml goes first, then the control files, then the optional windows
					// file; WPF searches merged dictionaries from last to first, so later files
					// win on duplicate keys.
					var themeShared = LoadResources(themeInfo.Folder + "/shared.xaml");
					if (themeShared != null) {
						themeResources.MergedDictionaries.Add(themeShared);
					}

					var commonResources = themeInfo.Resources;
					foreach (string resource in commonResources) {
						var resourceDict = LoadResources(resource);
						if (resourceDict != null) {
							themeResources.MergedDictionaries.Add(resourceDict);
						}
					}

					if (!String.IsNullOrEmpty(themeInfo.WindowsTheme)) {
						themeShared = LoadResources("windows/" + themeInfo.WindowsTheme);
						if (themeShared != null) {
							themeResources.MergedDictionaries.Add(themeShared);
						}
					}

                    // Stores the caller's value rather than the resolved name, and only after the
                    // resource files are in place; e.g. "None" is stored as "None".
                    theme = value;
					var actiproTheme = themeInfo.Actipro;
                    // Actipro takes the theme name as a string, so the enum value is passed
                    // through ToString.
                    ActiproSoftware.Windows.Themes.ThemeManager.CurrentTheme = actiproTheme.ToString();

                    // Load theme images
                    ResourceDictionary imageResources = new System.Windows.ResourceDictionary();
                    // The image dictionary is merged after the XAML files, so its keys take
                    // precedence; an image that failed to load is left out rather than stored as
                    // null.
                    themeResources.MergedDictionaries.Add(imageResources);
                    foreach (string path in themeImages) {
                        string name = System.IO.Path.GetFileNameWithoutExtension(path);
                        System.Windows.Media.ImageSource imageSource = GetThemeImage(themeInfo, path);
                        if (imageSource != null) {
                            imageResources.Add(name, imageSource);
                        }
                    }


                    // replace existing styles with new styles
                    foreach (Type key in styleMappings.Keys) {
                        // app.Resources holds each borrowed style directly, where it takes
                        // precedence over the merged theme dictionary, so without this step
                        // controls would keep the old theme's style. A base type with no style in
                        // the new theme stores null.
                        app.Resources[key] = app.TryFindResource(styleMappings[key]);
                    }

                    // apply Telerik style
					var telerikTheme = themeInfo.Telerik;
                    // The Telerik value of the table entry must be a key of StandardThemes;
                    // Form.ThemeChanged runs after resources, styles and both library themes are
                    // in place.
                    Telerik.Windows.Controls.StyleManager.ApplicationTheme = Telerik.Windows.Controls.ThemeManager.StandardThemes[telerikTheme];
                    Form.ThemeChanged();
                    Application.Log("End setting theme");
                }
            }
        }

        /// <summary>
        /// Selects a theme by index into SalThemes, e.g. 2 gives "XP" and 0 gives "None". An index
        /// outside 0 to 14 gives "Normal", which is not a table name, so the Theme setter falls
        /// back to "None"; themeNumber keeps the raw value either way.
        /// </summary>
        public static int ThemeNumber {
            get {
                return themeNumber;
            }
            set {
                themeNumber = value;
                Theme = value < 0 || value > (SalThemes.Length - 1) ? "Normal" : SalThemes[value];
            }
        }
        /// <summary>
        /// Names offered to callers in table order, leaving out IsInternal entries; those stay
        /// reachable through the native name or by setting their exact name.
        /// </summary>
        public static string[] Themes {
            get {
                List<String> list = new List<String>();
                foreach (var theme in themes) {
                    if (!theme.IsInternal) {
                        list.Add(theme.Name);
                    }
                }
                return list.ToArray();
            }
        }

        /// <summary>
        /// Applies a theme name stored as a string named resource; an empty or non-string resource,
        /// or none at all, leaves the theme unchanged.
        /// </summary>
        public static void LoadThemeFromResource(String resKey) {
            string theme = NamedResourceManager.GetNamedResource(resKey) as String;
            if (!string.IsNullOrEmpty(theme)) {
                Theme = theme;
            }
        }

        /// <summary>
        /// A constant pack URI of the application's own assembly rather than a directory;
        /// GetResourceStream uses the Windows Forms startup path for its disk lookups instead.
        /// </summary>
        public static String StartupPath {
            get {
                return @"pack://application:,,,/;component";
            }
        }
    }
    
    /// <summary>
    /// WPF print dialog whose result is reported as a DialogResult; Document and PrinterSettings
    /// are only stored here, and ShowDialog does not read them.
    /// </summary>
    public class PrintDialog : System.Windows.Controls.PrintDialog {
        public System.Drawing.Printing.PrintDocument Document { get; set; }

        public System.Drawing.Printing.PrinterSettings PrinterSettings { get; set; }


        /// <summary>
        /// Hides the base nullable-bool ShowDialog: a false result maps to Cancel and true to OK.
        /// </summary>
        public DialogResult ShowDialog() {
                if (!base.ShowDialog().Value) {
                    return DialogResult.Cancel;
                }
                return DialogResult.OK;
        }
    }
    /// <summary>
    /// Converts strings to Padding; any parse failure yields Padding(0) instead of an exception.
    /// </summary>
    public class PaddingConverter : System.ComponentModel.TypeConverter {

        public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext context, Type sourceType) {
            if (sourceType == typeof(string)) {
                return true;
            }
            return false;
        }

        public override bool CanConvertTo(System.ComponentModel.ITypeDescriptorContext context, Type destinationType) {
            return true;
        }

        /// <summary>
        /// Text without a comma becomes a uniform padding, e.g. "5" gives Padding(5); exactly four
        /// comma-separated integers go to the four-argument constructor in the given order, e.g.
        /// "1,2,3,4". Any other count such as "1,2", a non-number, or null text gives Padding(0).
        /// Int32.Parse allows spaces around each number, so "1, 2, 3, 4" also parses.
        /// </summary>
        public override Object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, Object value) {
            try {
                string text = value as string;
                if (text.IndexOf(',') == -1) {
                    return new Padding(Int32.Parse(text));
                }
                string[] values = text.Split(new char[] { ',' });
                if (values.Length == 4) {
                    return new Padding(Int32.Parse(values[0]), Int32.Parse(values[1]), Int32.Parse(values[2]), Int32.Parse(values[3]));
                }
            } catch { } // eat exception
            return new Padding(0);
        }

        public override Object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, Object value, Type destinationType) {
            return null;
        }
    }
}
