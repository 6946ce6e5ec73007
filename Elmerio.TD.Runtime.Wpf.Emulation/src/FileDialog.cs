using Elmerio.TD.Runtime.Wpf.Emulation;

using OpenFileDlg = Microsoft.Win32.OpenFileDialog;
using SaveFileDlg = Microsoft.Win32.SaveFileDialog;
using System.Windows.Forms;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    #region FileDialog

    /// <summary>
    /// File dialog
    /// </summary>
    public abstract class FileDialog
    {
        #region Construction
        /// <summary>
        /// Initializes a new instance of the <see cref="FileDialog"/> class.
        /// </summary>
        protected FileDialog()
        {
        }
        #endregion

        #region Methods (public)
        /// <summary>
        /// Shows the dialog.
        /// </summary>
        /// <returns>Returns <c>OK</c> if dialog was successful; otherwise, <c>Cancel</c>.</returns>
        public abstract DialogResult ShowDialog();

        /// <summary>
        /// Shows the dialog.
        /// </summary>
        /// <param name="window">The window.</param>
        /// <returns>Returns <c>OK</c> if dialog was successful; otherwise, <c>Cancel</c>.</returns>
        public abstract DialogResult ShowDialog(System.Windows.Window window);
        #endregion

        #region Properties (public)

        /// <summary>
        /// Gets or sets a value indicating whether [allow script change].
        /// </summary>
        /// <value><c>true</c> if [allow script change]; otherwise, <c>false</c>.</value>
        public bool AllowScriptChange { get; set; }
        
        /// <summary>
        /// Gets or sets a value indicating whether [allow simulations].
        /// </summary>
        /// <value><c>true</c> if [allow simulations]; otherwise, <c>false</c>.</value>
        public bool AllowSimulations { get; set; }
        
        /// <summary>
        /// Gets or sets a value indicating whether [allow vector fonts].
        /// </summary>
        /// <value><c>true</c> if [allow vector fonts]; otherwise, <c>false</c>.</value>
        public bool AllowVectorFonts { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [allow vertical fonts].
        /// </summary>
        /// <value><c>true</c> if [allow vertical fonts]; otherwise, <c>false</c>.</value>
        public bool AllowVerticalFonts { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [show help].
        /// </summary>
        /// <value><c>true</c> if [show help]; otherwise, <c>false</c>.</value>
        public bool ShowHelp { get; set; }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        /// <value>The title.</value>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the name of the file.
        /// </summary>
        /// <value>The name of the file.</value>
        public string FileName { get; set; }

        /// <summary>
        /// Gets or sets the filter.
        /// </summary>
        /// <value>The filter.</value>
        public string Filter { get; set; }

        /// <summary>
        /// Gets or sets the index of the filter.
        /// </summary>
        /// <value>The index of the filter.</value>
        public int FilterIndex { get; set; }

        /// <summary>
        /// Gets or sets the initial directory.
        /// </summary>
        /// <value>The initial directory.</value>
        public string InitialDirectory { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [restore directory].
        /// </summary>
        /// <value><c>true</c> if [restore directory]; otherwise, <c>false</c>.</value>
        public bool RestoreDirectory { get; set; }
        #endregion

        #region Properties
        internal bool Cancelled { get; set; }
        #endregion

    }

    /// <summary>
    /// Open file dialog
    /// </summary>
    public class OpenFileDialog : FileDialog
    {
        #region Construction
        /// <summary>
        /// Initializes a new instance of the <see cref="OpenFileDialog"/> class.
        /// </summary>
        public OpenFileDialog()
        {
        }
        #endregion

        #region Methods (public override)
        /// <summary>
        /// Shows the dialog.
        /// </summary>
        /// <returns>
        /// Returns <c>OK</c> if dialog was successful; otherwise, <c>Cancel</c>.
        /// </returns>
        public override DialogResult ShowDialog()
        {
            // A null owner is passed on, so the parameterless call behaves the same as calling the
            // other overload without a window.
            return this.ShowDialog(null);
        }
       
        /// <summary>
        /// Shows the dialog.
        /// </summary>
        /// <param name="window">The window.</param>
        /// <returns>Returns <c>OK</c> if dialog was successful; otherwise, <c>Cancel</c>.</returns>
        public override DialogResult ShowDialog(System.Windows.Window window)
        {
            DialogResult result;

            // Configure open file dialog box
            OpenFileDlg dlg = new OpenFileDlg();
            // Only these five settings reach the platform dialog. The Allow* flags, ShowHelp and
            // FilterIndex are not passed in.
            dlg.FileName = this.FileName;
            dlg.Filter = this.Filter;
            dlg.InitialDirectory = this.InitialDirectory;
            dlg.RestoreDirectory = this.RestoreDirectory;
            dlg.Title = this.Title;

            // Show open file dialog box
            result = (dlg.ShowDialog(window)??false) ? DialogResult.OK : DialogResult.Cancel;


            // Process open file dialog box results 
            this.FileName =  dlg.FileName;
            this.FilterIndex = dlg.FilterIndex;
                         
            return result;
        }
        #endregion
    }


    /// <summary>
    /// Save file dialog
    /// </summary>
    public class SaveFileDialog : FileDialog
    {
        #region Construction
        /// <summary>
        /// Initializes a new instance of the <see cref="SaveFileDialog"/> class.
        /// </summary>
        public SaveFileDialog()
        {
        }
        #endregion

        #region Methods (public override)
        /// <summary>
        /// Shows the dialog.
        /// </summary>
        /// <returns>Returns <c>OK</c> if dialog was successful; otherwise, <c>Cancel</c>.</returns>
        public override DialogResult ShowDialog()
        {
            return this.ShowDialog(null);
        }
       
        /// <summary>
        /// Shows the dialog.
        /// </summary>
        /// <param name="window">The window.</param>
        /// <returns>Returns <c>OK</c> if dialog was successful; otherwise, <c>Cancel</c>.</returns>
        public override DialogResult ShowDialog(System.Windows.Window window)
        {
            DialogResult result;

            // Configure save file dialog box
            SaveFileDlg dlg = new SaveFileDlg();
            dlg.FileName = this.FileName;
            dlg.Filter = this.Filter;
            dlg.InitialDirectory = this.InitialDirectory;
            dlg.RestoreDirectory = this.RestoreDirectory;
            dlg.Title = this.Title;

            // Show save file dialog box
            result = (dlg.ShowDialog(window)??false) ? DialogResult.OK : DialogResult.Cancel;


            // Process save file dialog box results 
            this.FileName =  dlg.FileName;
            this.FilterIndex = dlg.FilterIndex;
                         
            return result;
        }
        #endregion
    }
    #endregion
}
