/*
 * A modal dialog that asks for a mail user name and password, prefilled with the given values, and
 * reports whether OK was pressed.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// Interaction logic for MailLogin.xaml
    /// </summary>
    public partial class MailLogin : Window
    {
        private string userName, password;
        private bool okPressed;

        public MailLogin(string userName, string password)
        {
            this.userName = userName;
            this.password = password;
            Loaded += new RoutedEventHandler(HandleLoaded);
            InitializeComponent();
            okPressed = false;
        }

        private void HandleLoaded(object sender, RoutedEventArgs e){
            this.UserName.Text = this.userName;
            this.Password.Password = password;
            // Text is localized after the boxes are filled, once the window has loaded.
            Utils.Localize(this, "Mail");
        }

        /// <summary>
        /// Displays a modal dialog, and returns OK
        /// or Cancel.
        /// </summary>
        public static bool Display(ref string userName, ref string password)
        {
            // The fields are only overwritten by OK, so after Cancel or closing the window the
            // caller gets back its original values together with false.
            MailLogin form = new MailLogin(userName, password);
            form.ShowDialog();
            userName = form.userName;
            password = form.password;
            return form.okPressed;
        }

        private void OKClicked(object sender, RoutedEventArgs e)
        {
            // Entered values are stored in the fields so that Display can read them after the
            // window has closed.
            userName = UserName.Text;
            password = Password.Password;
            okPressed = true;
            Close();
        }

        private void CancelClicked(object sender, RoutedEventArgs e)
        {
            okPressed = false;
            Close();
        }

        private void TextChanged(object sender, TextChangedEventArgs e)
        {
            // OK is enabled only while both fields contain something other than white space; the
            // password handler applies the same rule.
            OKButton.IsEnabled = (UserName.Text.Trim().Length != 0 && Password.Password.Trim().Length != 0);
        }

        private void PasswordChanged(object sender, RoutedEventArgs e)
        {
            OKButton.IsEnabled = (UserName.Text.Trim().Length != 0 && Password.Password.Trim().Length != 0);
        }
    }
}
