/*
 * Provides a dialog that lists the installed printers through WMI's Win32_Printer class and
 * preselects the current default. When the user picks a printer with OK or a double-click, that
 * printer becomes the Windows default and the dialog closes. The printers list backs the ListBox,
 * so a list index maps straight to a Printer entry. The static helpers SetDefaultPrinter and
 * GetDefaultPrinter also work without the dialog. Every WMI failure is swallowed and reported only
 * as a false result or an empty list.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Management;
using Telerik.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// Interaction logic for PrintSetup.xaml
    /// </summary>
    public partial class PrintSetup : Window
    {
        /// <summary>
        /// Serves as the ItemsSource of printerList, so printerList.SelectedIndex is also an index
        /// into this list.
        /// </summary>
        private List<Printer> printers = new List<Printer>();

        public PrintSetup()
        {
            InitializeComponent();

            Title = i18n.Strings.PrinterSetupTitle;
            listTitle.Text = Runtime.i18n.Strings.Printer;
            okButton.Content = i18n.Strings.OK;
            cancelButton.Content = i18n.Strings.Cancel;

            SetupItemsSource();
        }

        /// <summary>
        /// DialogResult becomes true whenever a row is selected, even if SetDefaultPrinter returns
        /// false. With no selection the window closes with DialogResult left unset. The list is
        /// cleared in both cases before the window closes.
        /// </summary>
        void SelectPrinter()
        {
            if (printerList.SelectedIndex != -1)
            {
                Printer p = printers[printerList.SelectedIndex];
                SetDefaultPrinter(p.Name, p.DriverName, p.PortName);
                this.DialogResult = true;
            }
            printers.Clear();
            this.Close();
        }

        void okButton_Click(object sender, RoutedEventArgs e)
        {
            SelectPrinter();
        }

        private void printerList_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            SelectPrinter();
        }

        private void SetupItemsSource()
        {
            int n = 0;
            // Stays -1 when no printer reports Default, which leaves the list with no selection.
            int defi = -1;
            try
            {
                // An exception at any point stops the enumeration, but printers added before it
                // stay in the list.
                using (ManagementObjectSearcher searcher = new ManagementObjectSearcher(new SelectQuery("Win32_Printer")))
                {
                    using (ManagementObjectCollection coll = searcher.Get())
                    {
                        foreach (ManagementObject printer in coll)
                        {
                            // DeviceID is stored as Name because SetDefaultPrinter later matches
                            // on DeviceID.
                            printers.Add(new Printer(printer["DeviceID"].ToString(), printer["DriverName"].ToString(), printer["PortName"].ToString()));
                            if ((bool)printer["Default"])
                            {
                                defi = n;
                            }
                            n++;
                        }
                    }
                }
            }
            catch
            {
            }

            printerList.ItemsSource = printers;
            printerList.SelectedIndex = defi;
        }

        /// <summary>
        /// Makes one Win32_Printer the Windows default. The printer is found by DeviceID, and the
        /// driver and port are used to choose among several matches. Returns true only after the
        /// WMI SetDefaultPrinter method has been invoked; no match or any exception gives false.
        /// </summary>
        public static bool SetDefaultPrinter(string name, string driver, string port)
        {
            // Escapes the name for a quoted WQL string literal. A backslash is doubled and a quote
            // gets a backslash, so \\srv\P becomes \\\\srv\\P.
            string escapedName = name == null ? null : name.Replace("\\", "\\\\").Replace("'", "\\'");
            SelectQuery query = new SelectQuery("Win32_Printer", "DeviceID = '" + escapedName + "'");
            ManagementObject printer = null;

            try
            {
                using (ManagementObjectSearcher searcher = new ManagementObjectSearcher(query))
                {

                    using (ManagementObjectCollection coll = searcher.Get())
                    {
                        if (coll.Count == 1)
                        {
                            foreach (ManagementObject current in coll)
                            {
                                printer = current;
                                break;
                            }
                        }
                        else if (coll.Count > 1)
                        {
                            // With several matches, the first one whose DriverName and PortName
                            // equal the given values is used. When both driver and port are empty,
                            // the first match is taken.
                            foreach (ManagementObject current in coll)
                            {
                                if ((string.IsNullOrEmpty(driver) && string.IsNullOrEmpty(port)) ||
                                    (driver.Equals(current["DriverName"]) && port.Equals(current["PortName"])))
                                {
                                    printer = current;
                                    break;
                                }
                            }
                        }

                        if (printer != null)
                        {
                            printer.InvokeMethod("SetDefaultPrinter", null);
                            return true;
                        }
                    }
                }
            }
            catch
            {

            }
            return false;
        }

        /// <summary>
        /// Reads the printer that WMI marks as default. It succeeds only when exactly one such
        /// printer is found; otherwise every out value stays null and false is returned.
        /// </summary>
        public static bool GetDefaultPrinter(out string name, out string driver, out string port)
        {
            name = driver = port = null;

            try
            {
                using (ManagementObjectSearcher searcher = new ManagementObjectSearcher(new SelectQuery("Win32_Printer", "Default = true")))
                {
                    using (ManagementObjectCollection coll = searcher.Get())
                    {
                        if (coll.Count == 1)
                        {
                            foreach (ManagementObject current in coll)
                            {
                                // Here Name is read, not DeviceID as in SetupItemsSource.
                                name = current["Name"].ToString();
                                driver = current["DriverName"].ToString();
                                port = current["PortName"].ToString();
                                return true;
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return false;
        }
    }

    /// <summary>
    /// An immutable snapshot of one WMI printer entry as listed by PrintSetup.
    /// </summary>
    public struct Printer
    {
        private string name;
        private string driver;
        private string port;
        private string displayName;

        public Printer(string name, string driver, string port)
        {
            this.name = name;
            this.driver = driver;
            this.port = port;
            // Built once in the constructor. For example, name "Office" and port "LPT1:" give
            // "Office on LPT1:".
            this.displayName = name + " on " + port;
        }

        public string DisplayName
        {
            get
            {
                return displayName;
            }
        }

        public string Name
        {
            get
            {
                return name;
            }
        }

        public string DriverName
        {
            get
            {
                return driver;
            }
        }

        public string PortName
        {
            get
            {
                return port;
            }
        }
    }
}
