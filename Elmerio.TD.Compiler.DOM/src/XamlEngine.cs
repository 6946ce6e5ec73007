/*
 * Collects and writes the XAML output of a compilation through one shared instance reached via
 * Instance. InitializeEngine sets the output folder, rebuilds its .xaml subfolder and empties the
 * resource lists. Each window is then written into a fresh in-memory buffer made by
 * InitializeWriter, and SaveXamlFile parses that text and saves it as formName.xaml.
 * FinalizeEngine ends the run by copying the registered resource dictionaries and generating
 * app.xaml and Window_Main.xaml from embedded templates. Failures while deleting, parsing or
 * saving are logged at Information severity rather than thrown, except EmitExceptions of Failure
 * severity.
 */
using System.IO;
using System.Xml;
using System.Text;
using System.Collections.Generic;
using Elmerio.TD.Compiler.Typhoon;
namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// XamlEngine: Contains functions and storage objects needed to build a Xaml
    /// file.
    /// </summary>
    public class XamlEngine
    {
        /// <summary>
        /// Used as the subfolder name under OutputPath, both through Path.Combine and by direct
        /// concatenation.
        /// </summary>
        public const string XAML_DIR_NAME = ".xaml";
        public const string XAML_FILE_EXT = ".xaml";
        public const string ROOT_CONTAINER_ELEMENT = "Canvas";
        public const string WPFHOST_CONTAINER_ELEMENT = "Child";

        /// <summary>
        /// Resource dictionary paths to copy into the output and merge into app.xaml; relative
        /// entries are resolved against the application's AppPath.
        /// </summary>
        List<string> mXamlResourceFiles = new List<string>();
        /// <summary>
        /// Raw XAML resource snippets inserted verbatim into app.xaml.
        /// </summary>
        List<string> mXamlResources = new List<string>();
        /// <summary>
        /// Created on first access to Instance. The constructor is private, so no other instance
        /// can be built.
        /// </summary>
        private static XamlEngine m_instance;

        public StringWriter StringWriterObject {get;set;}
        /// <summary>
        /// Buffer behind StringWriterObject that SaveXamlFile reads; it exists only after
        /// InitializeWriter.
        /// </summary>
        StringBuilder mStringBuilderObject;
        public XamlTextWriter Writer { get; set; }
        public string OutputPath { get; set; }
        public NamespaceParser NSParser { get; set; }
        public NamespaceMap NSMap 
        {
            // Reads and replaces the map held by NSParser, which FinalizeWriter clears after each
            // document.
            get { return NSParser.NSMap; }
            set { NSParser.NSMap = value; }
        }
        public List<string> XamlResourceFiles 
        { 
            get { return mXamlResourceFiles; } 
        }
        public List<string> XamlResources 
        { 
            get { return mXamlResources; }
        }

        public static XamlEngine Instance
        {
            get
            {
                if (m_instance == null)
                {
                    m_instance = new XamlEngine();
                }
                return m_instance;
            }
        }

        /// <summary>
        /// Guards SetStartupFormProperties so only the first property list passed in is recorded.
        /// </summary>
        bool mStartupFormPropertiesSet;
        int mStartUpFormHeight;
        int mStartUpFormWidth;
        int mStartUpLeft;
        int mStartUpTop;
        string mStartUpState;
        
        private XamlEngine() 
        {
            NSParser = new NamespaceParser();
        }

        public void InitializeEngine(CompileTarget target, string appPath)
        {
            // OutputPath must be set before CreateOutputDirectory, which also appends a trailing
            // backslash to it.
            OutputPath = appPath;
            CreateOutputDirectory();
			mXamlResourceFiles.Clear();
            mXamlResources.Clear();
        }

        public void FinalizeEngine()
        {
            CopyResourceDictionaries();
            CreateAppXamlFile();
            CreateWindowMainXamlFile();
        }

        public void SetStartupFormProperties(SALPropertyList startFormProps)
        {
            if (!mStartupFormPropertiesSet)
            {
                bool success;
                foreach (ISALProperty currProp in startFormProps)
                {
                    switch (currProp.Type)
                    {
                        case PropertyType.Width:
                            {
                                // ILValue is read with int.Parse, so these properties must already
                                // be converted to whole numbers; any other text throws
                                // FormatException.
                                mStartUpFormWidth = int.Parse(currProp.ILValue);
                                break;
                            }
                        case PropertyType.Height:
                            {
                                mStartUpFormHeight = int.Parse(currProp.ILValue);
                                break;
                            }
                        case PropertyType.LocationX:
                            {
                                mStartUpLeft = int.Parse(currProp.ILValue);
                                break;
                            }
                        case PropertyType.LocationY:
                            {
                                mStartUpTop = int.Parse(currProp.ILValue);
                                break;
                            }
                        case PropertyType.InitialState:
                            {
                                // InitialState is stored by enum name, looked up from its numeric
                                // ILValue through SALNumericProperty.
                                mStartUpState = (currProp as SALNumericProperty).GetEnumName(int.Parse(currProp.ILValue), out success);
                                break;
                            }
                    }
                }
                mStartupFormPropertiesSet = true;
            }
        }

        private void CopyResourceDictionaries()
        {
            foreach (string rDictionary in mXamlResourceFiles)
            {
                // Every copy lands in the .xaml folder under its bare file name, and File.Copy is
                // called without overwrite, so two entries with the same file name make the second
                // copy throw.
                if (!Path.IsPathRooted(rDictionary))
                {
                    // OutputPath + XAML_DIR_NAME forms a folder path only because
                    // CreateOutputDirectory left OutputPath ending in a backslash.
                    File.Copy(Path.Combine(Application.GetApplication().AppPath, rDictionary), Path.Combine(this.OutputPath + XAML_DIR_NAME, Path.GetFileName(rDictionary)));
                }
                else
                {
                    File.Copy(rDictionary, Path.Combine(this.OutputPath + XAML_DIR_NAME, Path.GetFileName(rDictionary)));
                }
            }
        }

        /// <summary>
        /// Starts a new in-memory buffer for one XAML document; calling it again discards any text
        /// not yet saved.
        /// </summary>
        public void InitializeWriter()
        {
            mStringBuilderObject = new StringBuilder();
            StringWriterObject = new StringWriter(mStringBuilderObject);
            
            Writer = new XamlTextWriter(StringWriterObject);
        }

        public void FinalizeWriter()
        {
            // Flushing moves pending output into the StringBuilder that SaveXamlFile reads. The
            // namespace map is cleared so the next document starts with an empty one.
            Writer.Flush();
            Writer.Close();

            NSParser.NSMap.Clear();
        }

        private void CreateAppManifestFile()
        {
            // Plain concatenation works because OutputPath already ends in a backslash.
            string AppManifestFileName = OutputPath + "app.manifest";
            string appManifest = Resources.App_manifest;

            appManifest = appManifest.Replace("<namespace>", CompilationContext.AppNamespace);

            using (StreamWriter writerAppManifest = new StreamWriter(AppManifestFileName))
            {
                writerAppManifest.Write(appManifest);
            }
        }

        /// <summary>
        /// Creates app.xaml from the resource template, inserting the merged resource dictionaries and resources.
        /// </summary>
        private void CreateAppXamlFile()
        {
            string mergedResourceDictionary = "";

            string appXamlFilePath = Path.Combine(OutputPath, XAML_DIR_NAME) + "\\" + "app.xaml";
            string appXaml = Resources.App_xaml;
            appXaml = appXaml.Replace("<namespace>", CompilationContext.AppNamespace);
            // With no dictionaries or no resources, the matching placeholder is replaced by empty
            // text, so the template never keeps a raw INSERTDICTIONARIES or INSERTRESOURCES
            // marker.
            if (mXamlResourceFiles.Count > 0)
            {
                mergedResourceDictionary = "            <ResourceDictionary.MergedDictionaries>\r\n";
                foreach (string rDictionary in mXamlResourceFiles)
                {
                    // Only the file name is referenced, matching where CopyResourceDictionaries
                    // put the copy. For example, entries a\x.xaml and y.xaml produce Source values
                    // x.xaml and y.xaml.
                    mergedResourceDictionary += "            <ResourceDictionary Source=\"" + Path.GetFileName(rDictionary) + "\"/>\r\n";
                }
                mergedResourceDictionary += "            </ResourceDictionary.MergedDictionaries>\r\n";
                appXaml = appXaml.Replace("<INSERTDICTIONARIES>", mergedResourceDictionary);
            }
            else
            {
                appXaml = appXaml.Replace("<INSERTDICTIONARIES>", "");
            }
            if (mXamlResources.Count > 0)
            {
                mergedResourceDictionary = "";
                foreach (string theResource in mXamlResources)
                {
                    // Each snippet is indented but no line break is added, so any line breaks come
                    // from the snippets themselves.
                    mergedResourceDictionary += "            " + theResource;
                }
                appXaml = appXaml.Replace("<INSERTRESOURCES>", mergedResourceDictionary);
            }
            else
            {
                appXaml = appXaml.Replace("<INSERTRESOURCES>", "");
            }

            using (StreamWriter writerAppXaml = new StreamWriter(appXamlFilePath))
            {
                writerAppXaml.Write(appXaml);
            }
        }

        /// <summary>
        /// Creates Window_Main.xaml from the resource template matching the application type.
        /// </summary>
        private void CreateWindowMainXamlFile()
        {
            string appXamlFilePath = Path.Combine(OutputPath, XAML_DIR_NAME) + "\\" + "Window_Main.xaml";
            // Normal applications use the window template and all others the XBAP template. Both
            // get the same fixed 10 by 10 size at -1000,-1000.
            string appXaml = CompilationContext.WpfType == WPFApplicationType.Normal ? Resources.Window_MainXaml : Resources.Window_MainXamlXBAP;
            appXaml = appXaml.Replace("<namespace>", CompilationContext.AppNamespace);
            appXaml = appXaml.Replace("<WindowHeight>", "10");
            appXaml = appXaml.Replace("<WindowWidth>", "10");
            appXaml = appXaml.Replace("<WindowTop>", "-1000");
            appXaml = appXaml.Replace("<WindowLeft>", "-1000");

            using (StreamWriter writerAppXaml = new StreamWriter(appXamlFilePath))
            {
                writerAppXaml.Write(appXaml);
            }
        }

        /// <summary>
        /// Creates the output directory and a fresh .xaml subdirectory in it.
        /// </summary>
        private void CreateOutputDirectory()
        {
            if (!Directory.Exists(OutputPath))
            {
                Directory.CreateDirectory(OutputPath);
			}

            string xamlFolder = Path.Combine(OutputPath, XAML_DIR_NAME);

            if (Directory.Exists(xamlFolder))
            {
                //There are some files with Readonly properties when developers checkout the files from source code.So these files 
                //need to be made not Readonly, otherwise, the build will fail.
                string[] xamlFiles = Directory.GetFiles(xamlFolder);
                foreach (string xamlFile in xamlFiles)
                {
                    ResetFileReadOnlyAttribute(xamlFile, false);
                }
                // A failed delete is only logged at Information severity. CreateDirectory then
                // returns without error on the existing folder, and any files that were not
                // deleted stay.
                try
                {
                    Directory.Delete(Path.Combine(OutputPath, XAML_DIR_NAME), true);
                }
                catch
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.EmitImage, ErrorCode.UnableToDeleteXamlDirectory, ErrorSeverity.Information, 0, "");
                }
            }
            Directory.CreateDirectory(Path.Combine(OutputPath, XAML_DIR_NAME));
            // The trailing backslash lets other members build paths by plain concatenation.
            if (!OutputPath.EndsWith("\\"))
            {
                OutputPath += "\\";
			}
        }

        /// <summary>
        /// SetAttributes replaces all attributes: true leaves only ReadOnly, false resets to
        /// Normal. A missing file is ignored.
        /// </summary>
        public void ResetFileReadOnlyAttribute(string filePath, bool isReadOnly)
        {
            if (File.Exists(filePath))
            {
                if (isReadOnly)
                {
                    File.SetAttributes(filePath, FileAttributes.ReadOnly);
                    return;
                }
                File.SetAttributes(filePath, FileAttributes.Normal);
            }
        }

        /// <summary>
        /// It saves all XAML files(Windows and applcation, etc) generated by the compiler
        /// </summary>
        /// <param name="formName"></param>
        public void SaveXamlFile(string formName)
        {
            try
            {
                string s = mStringBuilderObject.ToString();
                string xamlFolder = Path.Combine(XamlEngine.Instance.OutputPath, XAML_DIR_NAME) + "\\";
                string filename = xamlFolder + formName + ".xaml";

                XmlDocument xmlDoorman = new XmlDocument();
                // If parsing fails, ValidateXaml only logs InValidXaml and the document stays
                // unloaded. Any exception from Save is then handled by the catch-all below.
                ValidateXaml(s, xmlDoorman);

                xmlDoorman.Save(filename);

            }
            catch (EmitException fe)
            {
                //Any exceptions that are not fatal should be ignored.
                if (fe.FailureSeverity == ErrorSeverity.Failure)
                {
                    throw fe;
                }
            }
            catch
            {
                // Any other exception, such as an I/O error while saving, is recorded with the
                // form name and not rethrown.
                CompilationContext.ErrorEngine.Add(ErrorPhase.EmitImage, ErrorCode.UnableToGenerateXamlImage, ErrorSeverity.Information, 0, formName);
            }
        }

        private void ValidateXaml(string xaml, XmlDocument xmlDoc)
        {
            try
            {
                xmlDoc.Load(new StringReader(xaml));
            }
            catch (System.Exception e)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.EmitImage, ErrorCode.InValidXaml, ErrorSeverity.Information, 0, e.Message);
            }
        }
    }
} //end of namespace Elmerio.TD.Compiler.DOM
