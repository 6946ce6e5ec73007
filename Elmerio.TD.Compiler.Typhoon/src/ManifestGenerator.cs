/*
 * Builds and signs a ClickOnce application manifest and an XBAP deployment manifest for a compiled
 * application, and reports failure as false plus a message in errText. The file-based Generate
 * loads the certificate and passes it to the certificate-based Generate. That overload may first
 * point the exe.config endpoint and a named binding at a proxy URL, then turns the working
 * directory's files into assembly or file references. The application manifest is written, given a
 * hostInBrowser element and signed. Its public key token, SHA1 hash and size then go into the
 * deployment manifest's reference, which is written and signed in turn.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.Build.Tasks.Deployment.Bootstrapper;
using Microsoft.Build.Tasks.Deployment.ManifestUtilities;
using System.Configuration;
using System.Security.Cryptography.X509Certificates;
using System.IO;
using System.Xml;
using System.ServiceModel.Configuration;

namespace Elmerio.TD.Compiler.Typhoon
{
    public class ManifestGenerator
    {
        /// <summary>
        /// Application name without extension; it is the default publisher and the base of the
        /// .exe, .manifest, .config and .xbap paths.
        /// </summary>
        string applicationName;
        string version;
        /// <summary>
        /// Directory holding the build output; Generate reassigns it to the directory of the
        /// combined application path.
        /// </summary>
        string workingDir;
        string certificateFile;
        string certificatePassword;
        string iniFilePath;
        string proxyUrl;
        private bool isNET4;
        /// <summary>
        /// Lower-case extensions, compared with FileInfo.Extension after ToLower, that never become
        /// manifest entries; applied to top-level and subfolder files alike.
        /// </summary>
        static readonly HashSet<string> excludeExtentions = new HashSet<string>();
        /// <summary>
        /// Lower-case file names that are skipped; checked only for files directly in the working
        /// directory, not in subfolders.
        /// </summary>
        static readonly HashSet<string> excludeFiles = new HashSet<string>();

        /// <summary>
        /// Fills both sets once, before the type is first used; all instances share them and only
        /// read them afterwards.
        /// </summary>
        static ManifestGenerator()
        {
            excludeExtentions.Add(".il");
            excludeExtentions.Add(".app");
            excludeExtentions.Add(".apt");
            excludeExtentions.Add(".apl");
            excludeExtentions.Add(".apd");
            excludeExtentions.Add(".exe");
            excludeExtentions.Add(".xbap");
            excludeExtentions.Add(".manifest");
            excludeExtentions.Add(".licenses");
            excludeExtentions.Add(".resources");
            excludeExtentions.Add(".td$save");
            excludeExtentions.Add(".res");

            excludeFiles.Add("project.proj");
            excludeFiles.Add("named_resources.resources");
            excludeFiles.Add("baml_generator.log");
            excludeFiles.Add("web.config");
        }

        /// <summary>
        /// Chooses how the ElmerioHttpService binding in exe.config is rewritten; defaults to true.
        /// </summary>
        private bool useCredential = true;
        public ManifestGenerator(string applicationName, string version, bool isNET4, string workingDir, string iniFilePath, string proxyUrl, string certificateFile, string certificatePass)
        {
            this.applicationName = applicationName;
            this.version = version;
            this.workingDir = workingDir;
            this.iniFilePath = iniFilePath;
            this.certificateFile = certificateFile;
            this.proxyUrl = proxyUrl;
            this.isNET4 = isNET4;
            // A null or empty password leaves certificatePassword null, so Generate opens the
            // certificate file without one; otherwise surrounding spaces are removed.
            if (!string.IsNullOrEmpty(certificatePass))
            {
                this.certificatePassword = certificatePass.Trim();
            }
        }

        public bool UseCredential
        {
            get { return useCredential; }
            set { useCredential = value; }
        }

        /// <summary>
        /// Loads the certificate from certificateFile and delegates to the certificate overload. A
        /// missing file or a CryptographicException, such as one from a wrong password, yields
        /// false with the message in errText; other exceptions reach the caller.
        /// </summary>
        public bool Generate(ref string errText, bool isPublish)
        {
            X509Certificate2 cert = null;
            try
            {
                if (!File.Exists(this.certificateFile))
                {
                    errText = "Specified certificate file does not exist: \r\n" + this.certificateFile;
                    return false;
                }
                if (string.IsNullOrEmpty(this.certificatePassword))
                    cert = new X509Certificate2(this.certificateFile);
                else
                    cert = new X509Certificate2(this.certificateFile, this.certificatePassword);
            }
            catch (System.Security.Cryptography.CryptographicException e)
            {
                errText = e.Message;
                return false;
            }

            return Generate(cert, ref errText, isPublish);
        }

        /// <summary>
        /// Returns true when any directory from the file's own folder up to, but not including,
        /// dirName has the Hidden attribute. The walk stops at the first directory whose FullName
        /// equals dirName exactly, or when no parent is left. Example: for root\pics\.cache\a.png
        /// with dirName root\pics, only root\pics\.cache is checked.
        /// </summary>
        private bool IsInHiddenFolder(FileInfo fi, string dirName)
        {
            DirectoryInfo curDir = fi.Directory;
            while (curDir != null && curDir.FullName != dirName)
            {
                if ((curDir.Attributes & FileAttributes.Hidden) != 0)
                    return true;
                curDir = curDir.Parent;
            }
            return false;
        }

        /// <summary>
        /// Main build; failures inside the outer try come back as false with errText. Example:
        /// workingDir C:\out and applicationName App give C:\out\App.exe, C:\out\App.exe.manifest,
        /// C:\out\App.exe.config and later C:\out\App.xbap.
        /// </summary>
        public bool Generate(X509Certificate2 cert, ref string errText, bool isPublish)
        {
            string appName = Path.Combine(this.workingDir, this.applicationName);
            string targetName = appName + ".exe";
            string manifestFile = targetName + ".manifest";
            string configFile= targetName + ".config";
            // The publisher falls back to the application name when the certificate subject has no
            // CN part.
            string publisher = this.applicationName;

            // UseNewLines puts each subject part on its own line and DoNotUseQuotes drops quoting,
            // so the first line starting with CN= gives the publisher; CN=Example Ltd yields
            // Example Ltd.
            using (StringReader sr = new StringReader(cert.SubjectName.Decode(X500DistinguishedNameFlags.DoNotUseQuotes | X500DistinguishedNameFlags.UseNewLines)))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    if (line.StartsWith("CN="))
                    {
                        publisher = line.Substring(3);
                        break;
                    }
                }
            }

            try
            {
                //Update balues in exe.config file
                if (!string.IsNullOrEmpty(proxyUrl) && File.Exists(configFile))
                {
                    try
                    {
                        // OpenExeConfiguration takes the executable path and opens its
                        // .exe.config; only the first client endpoint's address is replaced by
                        // proxyUrl. This block runs only when a proxy URL is given and the config
                        // file exists.
                        Configuration config = ConfigurationManager.OpenExeConfiguration(targetName);
                        ServiceModelSectionGroup serviceModel = config.GetSectionGroup("system.serviceModel") as ServiceModelSectionGroup;
                        if (serviceModel.Client.Endpoints.Count > 0)
                        {
                            serviceModel.Client.Endpoints[0].Address = new System.Uri(proxyUrl);
                        }
                        foreach (System.ServiceModel.Configuration.IBindingConfigurationElement bindingConfig in serviceModel.Bindings.WS2007HttpBinding.ConfiguredBindings)
                        {
                            // Only the binding named ElmerioHttpService changes; with credentials,
                            // reliable sessions are turned off and
                            // transport-with-message-credential security is used, otherwise
                            // security is none and reliable sessions are on.
                            if (bindingConfig.Name == "ElmerioHttpService")
                            {
                                WS2007HttpBindingElement binding = bindingConfig as WS2007HttpBindingElement;

                                if (useCredential)
                                {
                                    binding.ReliableSession.Enabled = false;
                                    binding.Security.Mode = System.ServiceModel.SecurityMode.TransportWithMessageCredential;
                                }
                                else
                                {
                                    binding.ReliableSession.Enabled = true;
                                    binding.Security.Mode = System.ServiceModel.SecurityMode.None;
                                }
                            }
                        }

                        // Saves the changed endpoint and binding before the manifest hashes are
                        // computed, so the manifest describes the updated config file.
                        config.Save();
                    }
                    catch (System.Exception exception)
                    {
                        // Config errors get their own prefix and stop the build before any
                        // manifest is touched.
                        errText = "Setting proxy server Url failed: " + exception.Message;
                        return false;
                    }
                }

                // Moves workingDir to the directory of the combined path; with a plain name like
                // App it stays the same, and the new value stays on the instance for later calls.
                this.workingDir = Path.GetDirectoryName(appName);
                ApplicationManifest man = new ApplicationManifest();

                // The process-wide current directory is switched to the working directory for the
                // build and restored in finally, even when a step throws.
                string currentDir = Environment.CurrentDirectory;
                try
                {
                    Environment.CurrentDirectory = this.workingDir;

                    // Copy the ini file
                    string iniFile = Path.Combine(this.workingDir, "sql.ini");
                    // sql.ini is copied only when the working directory lacks one and a source
                    // path was given; an existing copy is kept.
                    if (!File.Exists(iniFile) && !string.IsNullOrEmpty(this.iniFilePath))
                    File.Copy(iniFilePath, iniFile);

                    // Certificat file should not included in Manifest file
                    string certFileName = Path.GetFileName(this.certificateFile);

                    // Add all assemblies first
                    DirectoryInfo workDir = new DirectoryInfo(this.workingDir);
                    // A top-level file is kept only if its extension and name are not excluded and
                    // it is not the certificate file (compared case-insensitively), not empty and
                    // not hidden.
                    foreach (FileInfo fileInfo in workDir.GetFiles())
                    {
                        string fileName = fileInfo.Name;
                        string extension = fileInfo.Extension.ToLower();
                        if (!excludeExtentions.Contains(extension)
                            && !excludeFiles.Contains(fileName.ToLower())
                            && !fileName.Equals(certFileName, StringComparison.OrdinalIgnoreCase)
                            && fileInfo.Length > 0
                            && (fileInfo.Attributes & FileAttributes.Hidden) == 0 //not hidden
                            )
                        {
                            // A .dll becomes an assembly reference only when AssemblyIdentity can
                            // read an identity from it; other .dll files and everything else
                            // become plain file references, listed by bare file name.
                            if (extension == ".dll" && AssemblyIdentity.FromFile(fileInfo.FullName) != null)
                                man.AssemblyReferences.Add(fileName);
                            else
                                man.FileReferences.Add(fileName);
                        }
                    }


                    // Then folders
                    int rootDirLength = workDir.FullName.Length + 1;
                    // Each top-level subfolder except .xaml, .baml, td$tmp and hidden ones is
                    // searched recursively; a nested file is skipped when it lies under a hidden
                    // folder, has an excluded extension or is empty.
                    foreach (DirectoryInfo dirInfo in workDir.GetDirectories())
                    {
                        string dirName = dirInfo.Name;
                        if (dirName == ".xaml" || dirName == ".baml" || dirName == "td$tmp" || (dirInfo.Attributes & FileAttributes.Hidden) != 0)
                            continue;

                        foreach (FileInfo fileInfo in dirInfo.GetFiles("*.*", SearchOption.AllDirectories))
                        {
                            string extension = fileInfo.Extension.ToLower();
                            if (IsInHiddenFolder(fileInfo, dirInfo.FullName) ||
                                excludeExtentions.Contains(extension) ||
                                fileInfo.Length == 0)
                                continue;

                            // Strips the working directory path and its separator to get a
                            // relative name: for C:\out the length is 6, so 7 characters go and
                            // C:\out\img\a.png becomes img\a.png. The dirName variable is reused
                            // for this.
                            dirName = fileInfo.FullName.Substring(rootDirLength);
                            if (extension == ".dll" && AssemblyIdentity.FromFile(fileInfo.FullName) != null)
                                man.AssemblyReferences.Add(dirName);
                            else
                                man.FileReferences.Add(dirName);
                        }
                    }
                    
                    // For publish
                    if (isPublish)
                    {
                        // For publish, each path in AssemblyNameList is made relative to the
                        // Netbin folder in the same way, and ResolvedPath keeps the full path so
                        // resolving can find the file outside the working directory.
                        rootDirLength = AssemblyUtils.NetbinDirInfo.FullName.Length + 1;
                        foreach (string fileName in AssemblyUtils.AssemblyNameList)
                        {
                            string relativeName = fileName.Substring(rootDirLength);
                            AssemblyReference assemblyReference = new AssemblyReference(relativeName);
                            assemblyReference.AssemblyIdentity = AssemblyIdentity.FromFile(fileName);
                            assemblyReference.ResolvedPath = fileName;
                            man.AssemblyReferences.Add(assemblyReference);
                        }
                    }
                    // Manifest File setting
                    man.AssemblyIdentity = new AssemblyIdentity(this.applicationName, this.version)
                    {
                        Culture = "neutral",
                        ProcessorArchitecture = "x86",
                        Type = "win32",
                    };
                    man.IsClickOnceManifest = true;

                    // The executable is added as an assembly reference by its full targetName and
                    // made the entry point, with the same name and version as the manifest.
                    AssemblyReference entryPoint = man.AssemblyReferences.Add(targetName);
                    man.EntryPoint = entryPoint;
                    entryPoint.AssemblyIdentity = new AssemblyIdentity(this.applicationName, this.version)
                    {
                        Culture = "neutral",
                        ProcessorArchitecture = "x86",
                    };

                    // Requests full trust for the application.
                    TrustInfo trustInfo = new TrustInfo();
                    trustInfo.IsFullTrust = true;
                    man.TrustInfo = trustInfo;

                    // ResolveFiles looks up every reference in the working directory and then in
                    // the Netbin folder; UpdateFileInfo fills in their sizes and hashes, so the
                    // files must not change after this point.
                    man.ResolveFiles(new string[] { this.workingDir, AssemblyUtils.NetbinDirInfo.FullName });
                    man.UpdateFileInfo();

                    // Any earlier manifest is deleted before writing.
                    if (File.Exists(manifestFile))
                        File.Delete(manifestFile);

                    man.SourcePath = manifestFile;
                    ManifestWriter.WriteManifest(man);

                    // For NET4, the version of the first assembly reference is overwritten and the
                    // manifest is written again over the first output.
                    if (isNET4)
                    {
                        man.AssemblyReferences[0].AssemblyIdentity.Version = "4.0.30319.0";
                        ManifestWriter.WriteManifest(man);
                    }
                    // hostInBrowser is added to the written XML before signing, because any change
                    // after SignFile would break the signature.
                    AddHostInBrowser(man.SourcePath);

                    SecurityUtilities.SignFile(cert, null, man.SourcePath);
                    // The signed manifest is read back because signing is what sets the public key
                    // token that the deployment reference must carry.
                    Manifest am = ManifestReader.ReadManifest(man.SourcePath, false);
                    string publicKeyToken = am.AssemblyIdentity.PublicKeyToken;

                    DeployManifest dep = new DeployManifest();
                    dep.AssemblyIdentity = new AssemblyIdentity(this.applicationName, this.version)
                    {
                        ProcessorArchitecture = "x86",

                    };
                    // The deployment identity carries only name, version and x86; Install is
                    // false, and file extensions are mapped only for publish.
                    dep.Install = false;
                    dep.Publisher = publisher;
                    dep.Product = this.applicationName;
                    dep.MapFileExtensions = isPublish;//Always to true for publish
                    // Reference to the signed application manifest, given the same name, version,
                    // architecture, win32 type and public key token as the manifest's own
                    // identity.
                    AssemblyReference reference = new AssemblyReference(manifestFile);
                    reference.AssemblyIdentity = new AssemblyIdentity(this.applicationName, this.version)
                    {
                        ProcessorArchitecture = "x86",
                    };

                    reference.AssemblyIdentity.PublicKeyToken = publicKeyToken;
                    reference.AssemblyIdentity.Type = "win32";

                    long length;
                    string hash;
                    // Size and hash are taken from the signed file at this point; values computed
                    // earlier would not match the bytes on disk.
                    GetFileInfo(manifestFile, out hash, out length);
                    reference.Size = length;
                    reference.Hash = hash;

                    dep.EntryPoint = reference;
                    // The entry point is set before it is added to AssemblyReferences, and it is
                    // marked as a ClickOnce manifest reference rather than an assembly.
                    dep.EntryPoint.ReferenceType = AssemblyReferenceType.ClickOnceManifest;
                    dep.AssemblyReferences.Add(reference);

                    dep.ResolveFiles();
                    dep.UpdateFileInfo();

                    // The deployment manifest goes to appName.xbap; an existing one is deleted
                    // first.
                    dep.SourcePath = appName+".xbap";
                    if (File.Exists(dep.SourcePath))
                        File.Delete(dep.SourcePath);

                    ManifestWriter.WriteManifest(dep);
                    // compatibleFrameworks is inserted before signing, for the same reason as
                    // hostInBrowser.
                    if (isNET4)
                        AddCompatibleFrameworksNode(dep.SourcePath);
                    
                    SecurityUtilities.SignFile(cert, null, dep.SourcePath);
                }
                finally
                {
                    // Restores the caller's current directory on both success and failure.
                    Environment.CurrentDirectory = currentDir;
                }
            }
            catch (System.Exception ex)
            {
                // Any exception from the build, including those from signing and XML edits, is
                // reported only through errText.
                errText = ex.Message;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Returns the file's length and the Base64 of its SHA1 hash; the stream is closed in
        /// finally even if hashing throws.
        /// </summary>
        private void GetFileInfo(string path, out string hash, out long length)
        {
            FileInfo fileInfo = new FileInfo(path);
            length = fileInfo.Length;
            Stream file = null;
            try
            {
                file = fileInfo.OpenRead();
                System.Security.Cryptography.SHA1CryptoServiceProvider sha1 = new System.Security.Cryptography.SHA1CryptoServiceProvider();
                byte[] hashValue = sha1.ComputeHash(file);
                hash = Convert.ToBase64String(hashValue);
            }
            finally
            {
                if (file != null)
                    file.Close();
            }
        }

        /// <summary>
        /// Loads the manifest with external resolution off and appends an empty hostInBrowser
        /// element in the asm.v3 namespace to the first entryPoint element. It then rewrites the
        /// same file as UTF-8, indented by 4 spaces. The reader's using block ends before the
        /// writer opens the path, so the file is no longer held open when it is overwritten.
        /// </summary>
        private void AddHostInBrowser(string manPath)
        {
            XmlDocument xmlDoc;
            using (XmlTextReader xmlTextReader = new XmlTextReader(manPath))
            {
                xmlTextReader.XmlResolver = null;
                xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;
                xmlDoc.Load(xmlTextReader);
            }
            XmlNode nodeEntryPoint = xmlDoc.GetElementsByTagName("entryPoint")[0];
            XmlElement newElement = xmlDoc.CreateElement("hostInBrowser", "urn:schemas-microsoft-com:asm.v3");
            nodeEntryPoint.AppendChild(newElement);
            using (XmlTextWriter xmlTextWriter = new XmlTextWriter(manPath, Encoding.UTF8))
            {
                xmlTextWriter.Formatting = Formatting.Indented;
                xmlTextWriter.Indentation = 4;
                xmlDoc.WriteTo(xmlTextWriter);
            }
        }

        /// <summary>
        /// Declares co.v1 and co.v2 namespace prefixes on the root, then places a
        /// compatibleFrameworks block listing Client and Full profiles for target 4.0 right after
        /// the first child named deployment. Without such a child, only the prefixes are added
        /// before saving.
        /// </summary>
        private void AddCompatibleFrameworksNode(string xmlFile)
        {
            XmlDocument xmlDocument = new XmlDocument();
            xmlDocument.XmlResolver = null;
            xmlDocument.Load(xmlFile);
            XmlNode rootNode = xmlDocument.DocumentElement;
            XmlDocumentFragment xmlDocumentFragment = xmlDocument.CreateDocumentFragment();
            xmlDocumentFragment.InnerXml = "<compatibleFrameworks xmlns=\"urn:schemas-microsoft-com:clickonce.v2\"><framework targetVersion=\"4.0\" profile=\"Client\" supportedRuntime=\"4.0.30319\" /><framework targetVersion=\"4.0\" profile=\"Full\" supportedRuntime=\"4.0.30319\" /></compatibleFrameworks>";
            XmlAttribute xmlAttribute = xmlDocument.CreateAttribute("xmlns:co.v1");
            xmlAttribute.Value = "urn:schemas-microsoft-com:clickonce.v1";
            rootNode.Attributes.Append(xmlAttribute);
            xmlAttribute = xmlDocument.CreateAttribute("xmlns:co.v2");
            xmlAttribute.Value = "urn:schemas-microsoft-com:clickonce.v2";
            rootNode.Attributes.Append(xmlAttribute);
            
            for (int i = 0; i < rootNode.ChildNodes.Count; i++)
            {
                XmlNode childNode = rootNode.ChildNodes[i];
                if (childNode.Name == "deployment")
                {
                    rootNode.InsertAfter(xmlDocumentFragment, childNode);
                    break;
                }
            }
            xmlDocument.Save(xmlFile);
        }
        public static string GetAssemblyVersion(string manifestName)
        {
            try
            {
                Manifest mfst = ManifestReader.ReadManifest(manifestName, false);
                return mfst.AssemblyIdentity.Version;
            }catch
            {
                return "0.0.0.0";
            }
        }
    }
}
