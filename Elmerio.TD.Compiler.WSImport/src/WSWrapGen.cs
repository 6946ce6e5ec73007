/*
 * Turns a WSDL description into a compiled client proxy assembly through a fixed sequence of
 * public calls that share instance fields. InitializeEnvironment creates a random temp folder and
 * points mTempOutputPath at genlib.cs inside it. RetrieveWSDL reads the WSDL from a file or an
 * HTTP(S) address and prepares a SOAP importer, pulling in imported schemas. GenerateWrapperCode
 * writes the importer's C# into the temp file, GenerateWrapper compiles it to AssemblyName under
 * OutputPath, and GenerateAXL loads that assembly and exports its symbols. Each step reads fields
 * set by the earlier ones, so the calls must run in that order, and failures surface as plain
 * Exceptions with a step-specific message.
 */
using System;
using System.Linq;

using System.Net;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Web.Services.Description;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.CSharp;

namespace Elmerio.TD.Compiler.WSImport
{
/// <summary>
/// Description: This class helps to generate a wrapper assembly for any targeted WSDL.
/// </summary>
    public class WSWrapGen
    {
        #region Private Member Variables
        /// <summary>
        /// Parsed WSDL, assigned through ref by one of the two retrieval methods; it stays null
        /// until RetrieveWSDL succeeds.
        /// </summary>
        private System.Web.Services.Description.ServiceDescription mWsdlSD;
        /// <summary>
        /// Built by ImportWSDLSchemas and dereferenced by GenerateWrapperCode, so code generation
        /// must follow RetrieveWSDL.
        /// </summary>
        private System.Web.Services.Description.ServiceDescriptionImporter mImporter;
        /// <summary>
        /// File name of the compiled assembly; it is combined with mOutputPath both when compiling
        /// and when GenerateAXL loads the result.
        /// </summary>
        private string mAssemblyName = "";
        private string mWSDLPath = "";
        private string mOutputPath = "";
        /// <summary>
        /// Read only by the URL retrieval path; an empty or null user ID means no credentials are
        /// attached.
        /// </summary>
        private string mServerUserID = "";
        private string mServerUserPwd = "";
        /// <summary>
        /// Becomes the name of the single CodeNamespace that receives all generated proxy and data
        /// types.
        /// </summary>
        private string mTargetNamespace = "";
        /// <summary>
        /// Holds the temp folder only briefly, then the full path of the generated source file
        /// inside it.
        /// </summary>
        private string mTempOutputPath = "";
        #endregion

        #region Public Properties
        public string AssemblyName
        {
            get { return mAssemblyName; }
            set { mAssemblyName = value; }
        }
        public string OutputPath
        {
            get { return mOutputPath; }
            set { mOutputPath = value; }
        }
        public string ServerUserID
        {
            get { return mServerUserID; }
            set { mServerUserID = value; }
        }
        public string ServerUserPwd
        {
            get { return mServerUserPwd; }
            set { mServerUserPwd = value; }
        }
        public string TargetNamespace
        {
            get { return mTargetNamespace; }
            set { mTargetNamespace = value; }
        }
        public string WSDLPath
        {
            get { return mWSDLPath; }
            set { mWSDLPath = value; }
        }
        #endregion

        #region Public Methods
        public void InitializeEnvironment()
        {
            // CreateTempFolder assigns the new folder through ref, and the next statement turns
            // that folder into a file path.
            CreateTempFolder(ref mTempOutputPath);

            mTempOutputPath =
                System.IO.Path.Combine(mTempOutputPath,
                                       "genlib.cs");
        }

        public void RetrieveWSDL()
        {
            if (!mWSDLPath.ToUpper().StartsWith("HTTP"))
              RetrieveWSDLFromFile(ref mWsdlSD);
            else
              RetrieveWSDLFromURL(ref mWsdlSD);

            // Reached only after a successful read, because both readers throw on failure.
            ImportWSDLSchemas(mWsdlSD, ref mImporter);    
        }

        public void GenerateWrapper()
        {
            string targetAssembly = "";

            try
            {
                // For example OutputPath "C:\out" and AssemblyName "Svc.dll" give
                // "C:\out\Svc.dll"; no extension is added here.
                targetAssembly =
                    System.IO.Path.Combine(mOutputPath,
                                           mAssemblyName);

                // Compiles the file written by GenerateWrapperCode, so that method must have run
                // first.
                CompileSource(mTempOutputPath,
                              targetAssembly);

            }
            catch (Exception e)
            {
                throw e;
            }
        }
        public void GenerateAXL()
        {
            DotNetExplorer.GAIL.LibManager GAIL;

            try
            {
                GAIL = new DotNetExplorer.GAIL.LibManager();
                // Uses the same OutputPath and AssemblyName pair that GenerateWrapper compiled to.
                // A false return becomes an exception, which the catch below wraps again, so the
                // message reads "Failed to generate AXL: Failed to load generated wrapper
                // assembly".
                if (!GAIL.LoadCustomAssembly(mOutputPath,
                                             mAssemblyName))
                {
                    throw new Exception("Failed to load generated wrapper assembly");
                }

                // The exported output goes to mOutputPath, next to the assembly.
                GAIL.ExportSymbolsWS(mOutputPath);
            }
            catch (Exception e)
            {
                throw new Exception("Failed to generate AXL: " + e.Message);
            }

            GAIL = null;
        }
        #endregion

        #region Private/Protected Methods
        /// <summary>
        /// Creates a fresh SOAP importer for the description and adds every schema named by an
        /// xsd:import in the inline schemas, resolving each location against mWSDLPath.
        /// </summary>
        private void ImportWSDLSchemas(ServiceDescription wsdlSD, ref ServiceDescriptionImporter importer)
        {
            WebClient ws = null;

            try
            {
                importer =
                    new ServiceDescriptionImporter();

                importer.ProtocolName = "SOAP";
                // No CodeGenerationOptions flags are set, so none of the optional code forms, such
                // as generated properties, are requested.
                importer.CodeGenerationOptions =
                                System.Xml.Serialization.CodeGenerationOptions.None;

                importer.AddServiceDescription(wsdlSD,
                                               null,
                                               null);

                // Only xsd:import entries of the inline schemas are followed; includes, redefines
                // and imports inside the fetched schemas are not processed.
                foreach (XmlSchema schema in wsdlSD.Types.Schemas)
                {
                    foreach (XmlSchemaObject schemaObject in schema.Includes)
                    {
                        if (schemaObject is XmlSchemaImport)
                        {
                            var baseUri = new Uri(mWSDLPath);
                            var newUri = new Uri(baseUri, ((XmlSchemaExternal)schemaObject).SchemaLocation);

                            System.IO.Stream stream = null;

                            try
                            {
                                // One WebClient is created lazily and reused for every imported
                                // schema.
                                if (ws == null)
                                {
                                    ws = new WebClient();
                                }
                                stream = ws.OpenRead(newUri);
                                // A schema that cannot be fetched or parsed hits the empty catch
                                // and is left out, and the loop moves to the next import.
                                XmlSchema importedSchema = XmlSchema.Read(stream, null);
                                importer.Schemas.Add(importedSchema);
                            }
                            catch
                            {
                            }
                            finally
                            {
                                if (stream != null)
                                {
                                    stream.Close();
                                    stream = null;
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                // Any failure that reaches here is replaced by this fixed message, and the
                // original cause is dropped.
                throw new Exception("Failed to import type information from the WSDL");
            }
        }
        /// <summary>
        /// Builds a compile unit holding one namespace, lets the importer fill it with proxy and
        /// data types, and writes it as C# to mTempOutputPath, overwriting any earlier file.
        /// </summary>
        public void GenerateWrapperCode()
        {
            CodeNamespace wrapperNamespace;
            CodeCompileUnit wrapperCompileUnit = null;
            CSharpCodeProvider cSharpCodeProvider = null;
            CodeGeneratorOptions cSharpCodeOptions = null;
            System.IO.StreamWriter sw = null;
            System.CodeDom.Compiler.IndentedTextWriter tw = null;

            try
            {
                wrapperNamespace = new CodeNamespace(mTargetNamespace);
                wrapperCompileUnit = new CodeCompileUnit();
                wrapperCompileUnit.Namespaces.Add(wrapperNamespace);

                // The warnings value returned by Import is not checked; only a thrown exception
                // stops generation.
                mImporter.Import(wrapperNamespace, wrapperCompileUnit);

                cSharpCodeProvider = new Microsoft.CSharp.CSharpCodeProvider();

                // With the empty default path, meaning InitializeEnvironment was not called, this
                // constructor throws and the error surfaces as "Failed to generate interop code".
                sw = new StreamWriter(mTempOutputPath);
                tw = new IndentedTextWriter(sw);

                cSharpCodeOptions = new CodeGeneratorOptions();

                cSharpCodeProvider.GenerateCodeFromCompileUnit(wrapperCompileUnit,
                                                               tw, cSharpCodeOptions);
                // Closing the indented writer, then the stream writer, flushes the source to disk
                // before GenerateWrapper compiles it.
                tw.Close();
                tw = null;
                sw.Close();
                sw = null;
            }
            catch(Exception ex)
            {
                throw new Exception("Failed to generate interop code: \r\n\r\n" + ex.Message);
            }
        }
        /// <summary>
        /// Downloads the WSDL from mWSDLPath, with credentials when a user ID is set, and parses
        /// it; the finally block closes the stream on both success and failure.
        /// </summary>
        private void RetrieveWSDLFromURL(ref ServiceDescription wsdlSD)
        {
            System.Net.WebClient wcWSDL;
            Stream streamWSDL = null;

            try
            {
                try
                {
                    //retrieve the WSDL
                    wcWSDL = new WebClient();
                    
                    if (!String.IsNullOrEmpty(mServerUserID))
                        wcWSDL.Credentials = 
                            new NetworkCredential(mServerUserID,
                                                  mServerUserPwd);
                    // The handler is added to the process-wide ServicePointManager, so it applies
                    // to later HTTPS connections in the process, and each call to this method
                    // subscribes it again.
                    System.Net.ServicePointManager.ServerCertificateValidationCallback +=
                        new System.Net.Security.RemoteCertificateValidationCallback(ValidateServerCertificate);


                    streamWSDL = 
                        wcWSDL.OpenRead(mWSDLPath);

                    wsdlSD = 
                        System.Web.Services.Description.
                            ServiceDescription.Read(streamWSDL);
                }
                catch(Exception ex)
                {
                    wcWSDL = null;
                    string message = ex.Message;

                    // An inner exception's message is appended on its own line so the cause behind
                    // a wrapped network or XML error is shown.
                    if(ex.InnerException != null)
                       message += "\r\n" + ex.InnerException.Message;

                    throw new Exception("Failed to import the WSDL:\r\n\r\n" + message);
                }
            }
            finally
            {
                if (streamWSDL != null)
                {
                    streamWSDL.Close();
                    streamWSDL = null;
                }
                wcWSDL = null;
            }
        }
        /// <summary>
        /// Accepts a certificate with no policy errors at once. Otherwise it lists each flagged
        /// problem and asks in a Yes/No dialog, returning true only on Yes. For example ChainErrors
        /// plus NameMismatch produce two lines in the message.
        /// </summary>
        public static bool ValidateServerCertificate(
              object sender,
              System.Security.Cryptography.X509Certificates.X509Certificate certificate,
              System.Security.Cryptography.X509Certificates.X509Chain chain,
              System.Net.Security.SslPolicyErrors sslPolicyErrors)
        {
            string errStr = "";
            if (sslPolicyErrors == System.Net.Security.SslPolicyErrors.None)
                return true;

            if ((sslPolicyErrors & System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) == System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors)
            {
                errStr += "\r\nRemote certificate has chain errors";
            }
            if ((sslPolicyErrors & System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) == System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch)
            {
                errStr += "\r\nRemote certificate has a name mismatch";
            }
            if ((sslPolicyErrors & System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) == System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable)
            {
                errStr += "\r\nRemote certificate not available";
            }

            // The modal Windows Forms dialog blocks the connection until the user answers.
            if (System.Windows.Forms.MessageBox.Show("The certifcate offered by the server has problems: \r\n" + errStr + "\r\n\r\nProceed anyway?", "SSL Certificate Warning", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Reads and parses a local WSDL file; a missing file raises "File not found", which is
        /// wrapped like any other failure into "Failed to import the WSDL".
        /// </summary>
        private void RetrieveWSDLFromFile(ref ServiceDescription wsdlSD)
        {
            System.IO.FileStream fileStreamWSDL;

            try
            {
                if (!System.IO.File.Exists(mWSDLPath))
                    throw new Exception("File not found");

                fileStreamWSDL = System.IO.File.OpenRead(mWSDLPath);

                wsdlSD = System.Web.Services.Description.ServiceDescription.Read(fileStreamWSDL);
                fileStreamWSDL.Close();
                fileStreamWSDL = null;
            }
            catch (Exception e)
            {
                string message = e.Message;

                if (e.InnerException != null)
                    message += "\r\n" + e.InnerException.Message;

                throw new Exception("Failed to import the WSDL:\r\n\r\n" + message);
            }
        }
        /// <summary>
        /// Compiles one source file into targetAssembly against a fixed set of framework
        /// references, removing any older copy first. results.Errors holds warnings as well as
        /// errors, so any entry of either kind is joined into the message and makes the method
        /// throw.
        /// </summary>
        private void CompileSource(string sourceFile,
                                   string targetAssembly)
        {
            CSharpCodeProvider codeProv;
            string error = "";

            try
            {
                if (System.IO.File.Exists(targetAssembly))
                {
                    try
                    {
                        // If the old file cannot be deleted, for instance because a running
                        // process holds it, compilation is not attempted.
                        System.IO.File.Delete(targetAssembly);
                    }
                    catch
                    {
                        throw new Exception("Failed to remove existing DLL");
                    }
                }

                codeProv = new CSharpCodeProvider();
                CompilerParameters compilerParams = new CompilerParameters();
                compilerParams.OutputAssembly = targetAssembly;
                // These references supply the framework types the generated proxy code builds on:
                // web service client bases, XML serialization and data types.
                compilerParams.ReferencedAssemblies.Add("System.dll");
                compilerParams.ReferencedAssemblies.Add("System.Web.Services.dll");
                compilerParams.ReferencedAssemblies.Add("System.Xml.dll");
                compilerParams.ReferencedAssemblies.Add("System.Data.dll");
                CompilerResults results =
                    codeProv.CompileAssemblyFromFile(compilerParams,
                                                     new string[] { sourceFile });

                foreach (CompilerError e in results.Errors)
                {
                    error += e.ToString() + "\r\n";
                }

                if (error != "")
                {
                    throw new Exception(error);
                }
            }
            catch (Exception e)
            {
                throw new Exception("Failed to compile wrapper classes: \r\n" + e.Message);
            }

        }
        /// <summary>
        /// Picks a random name under the system temp path, creates that folder and hands its path
        /// back through the ref parameter.
        /// </summary>
        private void CreateTempFolder(ref string folderPath)
        {
            try
            {
                folderPath = 
                       System.IO.Path.Combine(
                              System.IO.Path.GetTempPath(),
                              System.IO.Path.GetRandomFileName()
                                              );

                // A randomly named folder seldom exists already; if it does, it is deleted with
                // its contents and any deletion error is ignored.
                if (System.IO.Directory.Exists(folderPath))
                {
                    try
                    {
                        System.IO.Directory.Delete(
                                folderPath,
                                true);
                    }
                    catch (Exception)
                    {
                    }
                }

                // When the folder is still present, this waits briefly; CreateDirectory does not
                // fail on an existing directory, so the next step succeeds either way.
                if (System.IO.Directory.Exists(folderPath))
                {
                    System.Threading.Thread.Sleep(10);
                }

                System.IO.Directory.CreateDirectory(folderPath);
            }
            catch
            {
                // Any failure, such as an unwritable temp path, is replaced by this fixed message.
                throw new Exception("Failed to create temporary folder");
            }
        }

        #endregion
    }
}
