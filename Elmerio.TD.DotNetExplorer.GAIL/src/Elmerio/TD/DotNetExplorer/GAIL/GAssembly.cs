/*
 * Wraps a loaded .NET assembly so its types can be turned into GClass wrappers, registered with a
 * library manager and written out as symbol XML. GAssembly holds the assembly's identity strings
 * and its class lists, while a subclass decides how the assembly is loaded and which SAL lines
 * load it and build objects from it. Classes is filled either one type at a time through FindClass
 * or all at once through LoadAllClasses, and RegisterClasses reads it. EmitSymbolInfo writes only
 * the Selected lists, which callers fill. Two wrappers are equal when their wrapped assemblies
 * have the same full name.
 */
using System;
using SalCDK;

using System.IO;
using System.Xml;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    /// <summary>
    /// A subclass must set NETAssembly before FindClass or LoadAllClasses is used, and call
    /// Initialize to fill Culture, PublicKey and Version.
    /// </summary>
    public abstract class GAssembly : IGAssembly, ISymbolEmitter
    {
        /// <summary>
        /// Writes into function the SAL line that builds an instance of className from this
        /// assembly.
        /// </summary>
        public abstract void AddConstructorCall(CSalFunction function, string className);
        
        public abstract void AddLoadAssemblyCall(CSalFunction function);


        /// <summary>
        /// All four lists start empty; the Selected lists are filled by callers, not here.
        /// </summary>
        public GAssembly()
        {
            this.Classes = new GClassList();
            SelectedClasses = new GClassList();
            SelectedEnumes = new GEnumList();
            ReferencedAssemblies = new GAssemblyList();
        }

        public String Name { get; set; }

        public String Version { get; set; }

        public String Culture { get; set; }

        public String PublicKey { get; set; }

        public String Path { get; set; }


        /// <summary>
        /// Reflection handle read by FindClass, LoadAllClasses, the equality operators and
        /// CustomAssembly's generated lines.
        /// </summary>
        public System.Reflection.Assembly NETAssembly { get; set; }


        public IGClassList Classes { get; set; }

        public IGAssemblyList ReferencedAssemblies { get; set; }


        /// <summary>
        /// Only the Selected lists, not Classes, reach EmitSymbolInfo.
        /// </summary>
        public IGClassList SelectedClasses { get; set; }

        public IGEnumList SelectedEnumes { get; set; }


        /// <summary>
        /// Writes one assembly element holding the selected enums and then the selected classes,
        /// each preceded by a line break so the XML keeps one child per line.
        /// </summary>
        public void EmitSymbolInfo(XmlWriter writer)
        {
            writer.WriteStartElement("assembly");
            writer.WriteAttributeString("name", this.Name);

            foreach (IGEnum item in SelectedEnumes)
            {
                writer.WriteString(Environment.NewLine);
                item.EmitSymbolInfo(writer);
            }

            foreach (IGClass item in SelectedClasses)
            {
                if (item.Name != "IntPtr") { // there are some duplicates between Assemblies for this, just skip
                    writer.WriteString(Environment.NewLine);
                    item.EmitSymbolInfo(writer);
                }
            }

            writer.WriteString(Environment.NewLine);
            writer.WriteEndElement();
        }

        /// <summary>
        /// Returns the cached wrapper for the full type name, or builds one from NETAssembly and
        /// caches it in Classes; returns null when the assembly has no such type.
        /// </summary>
        public IGClass FindClass(string qualifiedClassName)
        {
            
            IGClass gClass = Classes[qualifiedClassName];

            //if it doesn't already exist, process new one...
            if (gClass == null)
            {
                // Assembly.GetType returns null rather than throwing for an unknown name, and the
                // null check below relies on that.
                Type type = NETAssembly.GetType(qualifiedClassName);
                
                if (type != null)
                {
                    gClass = new GClass(this, type);
                    Classes.Add(gClass);
                }
            }

            return gClass;
        }


        /// <summary>
        /// Wraps every type that passes the filter and appends it to Classes; skipped types are
        /// only passed to Utils.Log.
        /// </summary>
        public void LoadAllClasses()
        {
            foreach (Type type in this.NETAssembly.GetTypes())
            {
                // IsAnsiClass holds for any type with ANSI string format, so this test lets more
                // than classes through to the next filter.
                if (type.IsClass || type.IsAnsiClass)
                {
                    // Generic types, non-public non-enum types, EventArgs, EventHandler, types
                    // Utils.IsFilteredType rejects and types already in Classes are left out; the
                    // last test keeps wrappers added by FindClass from being duplicated.
                    if (!type.IsGenericType && (type.IsPublic || type.IsEnum) && type != typeof(EventArgs) && type != typeof(EventHandler)  && !Utils.IsFilteredType(type) && !TypeLoaded(type))
                    {
                        IGClass gClass = new GClass(this, type);
                        this.Classes.Add(gClass);
                    }
                    else
                    {
                        Utils.Log("Generic, non-public types are skipped." + type.FullName);
                    }
                }
                else
                {
                    Utils.Log("Non Class types are skipped. " + type.FullName);
                }
            }
        }


        /// <summary>
        /// Linear scan that compares the wrapped Type objects by reference.
        /// </summary>
        bool TypeLoaded(Type type)
        {
            foreach (IGClass item in Classes)
            {
                if (item.InternalObjectType == type)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Set once registration has run; later calls return at once, even with a different libMgr.
        /// </summary>
        bool classesRegistered = false;
        public void RegisterClasses(ILibManager libMgr)
        {
            if (!classesRegistered)
            {
                // Loads everything only when nothing is cached yet; if FindClass has already added
                // classes, just those are registered.
                if (Classes.Count == 0)
                    this.LoadAllClasses();

                foreach (IGClass c in Classes)
                {
                    libMgr.RegisterClass(c.FullName, c);
                }

                classesRegistered = true;
            }



        }



        /// <summary>
        /// Builds lowercase hex, two digits per byte, e.g. bytes 0x0A and 0xFF give "0aff"; an
        /// empty token gives an empty string.
        /// </summary>
        private string ConvertPublicKeyToString(byte[] key)
        {
            string s = "";
            for (int i = 0; i < key.GetLength(0); i++)
            {
                s += String.Format("{0:x2}", key[i]);
            }
            return s;
        }



        /// <summary>
        /// Copies the culture name, public key token and version from assemblyName; CustomAssembly
        /// calls it after setting NETAssembly.
        /// </summary>
        protected virtual void Initialize(System.Reflection.AssemblyName assemblyName)
        {
            this.Culture = assemblyName.CultureInfo.Name;

            this.PublicKey = ConvertPublicKeyToString(assemblyName.GetPublicKeyToken());            

            this.Version = assemblyName.Version.ToString();
        }



        // Overload == operator
        public static bool operator ==(GAssembly assemblyThis, GAssembly assemblyThat)
        {
            if (ReferenceEquals(assemblyThis, assemblyThat))
            {
                return true;
            }
            // A null operand, or one with no loaded assembly, equals nothing but itself.
            if (ReferenceEquals(assemblyThis, null) || ReferenceEquals(assemblyThat, null) || assemblyThis.NETAssembly == null || assemblyThat.NETAssembly == null)
            {
                return false;
            }
            // Two wrappers of the same assembly loaded separately compare equal, since only the
            // full display names are compared.
            if (assemblyThis.NETAssembly.FullName.Equals(assemblyThat.NETAssembly.FullName))
            {
                return true;
            }
            return false;
        }

        // Overload != operator
        public static bool operator !=(GAssembly assemblyThis, GAssembly assemblyThat)
        {
            return !(assemblyThis == assemblyThat);
        }

    }

    /// <summary>
    /// Assembly loaded from a file on disk; the generated SAL lines refer to it by file name only.
    /// </summary>
    public class CustomAssembly : GAssembly
    {
        public CustomAssembly(String name, String path)
        {

            // Loads from the combined path. name must include its extension, and the generated
            // calls name the same file.
            this.NETAssembly = System.Reflection.Assembly.LoadFrom(System.IO.Path.Combine(path, name));
            // Name comes from the assembly's metadata, not from the name argument, so the two can
            // differ.
            System.Reflection.AssemblyName assemblyName = this.NETAssembly.GetName();
            this.Name = assemblyName.Name;
            this.Path = path;

            base.Initialize(assemblyName);
        }

        public override void AddConstructorCall(CSalFunction function, string className)
        {
            // Emits one SAL line that passes the loaded file's name, the class name and the SAL
            // variable payLoad to the base constructor overload.
            function.AddLine("Call this.__Base_Constructor_Overload2( '" + System.IO.Path.GetFileName(NETAssembly.Location) + "', '" + className + "', payLoad )", 0);
        }

        public override void AddLoadAssemblyCall(CSalFunction function)
        {
            // The generated SAL code resolves the file against the application's current
            // directory, not against the path given to the constructor.
            function.AddLine("Call SalFileGetCurrentDirectory( appDir )", 0);
            function.AddLine("Call GAIL_LoadCustomAssembly(appDir, '" + System.IO.Path.GetFileName(NETAssembly.Location) + "')", 0);
        }
    }
}
