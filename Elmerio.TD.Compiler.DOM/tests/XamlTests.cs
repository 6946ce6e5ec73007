/*
 * Compiles a WPF program with one form holding a button, then checks the XAML files the compile
 * writes under the application path. It checks the file names, the form's root element, class,
 * title, pixel width and button, and the class named in app.xaml.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class XamlTests
    {
        [Fact]
        public void WpfProgramWritesTheXamlOfItsWindowsAndApplication()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domxaml" + Guid.NewGuid().ToString("N"));
            ProgramBuilder b = new ProgramBuilder("WpfApp", CompileTarget.WPF);
            b.App.AppPath = dir;
            // The form is built by hand with fixed outline handles rather than through
            // ProgramBuilder.Window.
            Form form = new Form(b.App);
            form.hItem = 100;
            form.Type = Datatype.Form;
            form.Name = "frmMain";
            b.App.AddChild(form);
            form.Properties.Add(PropertyType.Title, "Main Window");
            form.Properties.Add(PropertyType.Width, "4");
            Control button = new Control(form);
            button.hItem = 101;
            button.Type = Datatype.Button;
            button.Name = "pbOk";
            form.AddChild(button);
            button.Properties.Add(PropertyType.Title, "OK");

            // Compile alone writes the XAML; nothing is assembled.
            b.App.Compile();

            string xamlDir = Path.Combine(dir, XamlEngine.XAML_DIR_NAME);
            // Ordinal order puts the uppercase W before lowercase letters, so Window_Main.xaml
            // comes first.
            Assert.Equal(new[] { "Window_Main.xaml", "app.xaml", "frmMain.xaml" },
                Directory.GetFiles(xamlDir).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal).ToArray());
            XmlDocument window = new XmlDocument();
            window.Load(Path.Combine(xamlDir, "frmMain.xaml"));
            XmlElement root = window.DocumentElement;
            Assert.Equal("SalForm", root.LocalName);
            // The class is the application name as namespace plus the form name.
            Assert.Equal("WpfApp.frmMain", root.GetAttribute("x:Class"));
            Assert.Equal("Main Window", root.GetAttribute("Text"));
            // Four inches at 80 pixels an inch, the ratio of a window without a font.
            Assert.Equal("320", root.GetAttribute("Width"));
            // The button is matched by local name, so its XAML namespace need not be given.
            XmlElement okButton = (XmlElement)root.SelectSingleNode("//*[local-name()='SalButton']");
            Assert.Equal("pbOk", okButton.GetAttribute("x:Name"));
            Assert.Equal("OK", okButton.GetAttribute("Text"));
            Assert.Contains("x:Class=\"WpfApp.App\"", File.ReadAllText(Path.Combine(xamlDir, "app.xaml")));
        }
    }
}
