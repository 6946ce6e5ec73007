namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// The kind of assembly a compile produces. CompilationContext.InitializeContext maps the
    /// IDE's target strings onto the first five; the others are named by the DOM's checks for
    /// targets this compiler does not build, so those checks are never true.
    /// </summary>
    public enum CompileTarget
    {
        WinForm,
        WPF,
        Library,
        Dynalib,
        WebService,
        Console,
        Windows = WinForm,
        WindowsForms = WinForm,
        Window = WinForm,
        Dll = Library,
        Lib = Library,
        Applet = 100,
        AutoServices,
        CSApp,
        CSClient,
        CSCompatExe,
        CSCompatLibrary,
        CSUI,
        CSharp,
        Client,
        GUIClass,
        GUIInterface,
        WinCustomXaml,
        WorkFlow
    }
}
