/*
 * Compiles window programs, forms, window classes and menus, and checks them mostly through the IL
 * text that assembling writes as the program's .il file in the application path, and through the
 * generated XAML. Method cuts one method's text out of that IL, and AssertInOrder requires
 * fragments to occur in sequence, so each check pins both what a method calls and in which order.
 * Most tests build with ProgramBuilder, compile, require zero errors and then assemble. The
 * WinForms test reads CompilationContext.EmitEngine.GetText() without assembling, and the last
 * test expects that text to be empty for a program with errors.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class FormProgramTests
    {
        /// <summary>
        /// The prefix runtime window types carry in IL: the assembly name in brackets, then the
        /// namespace.
        /// </summary>
        private const string Windows = "[Elmerio.TD.Runtime.Wpf.Windows]Elmerio.TD.Runtime.Windows.";

        /// <summary>
        /// The text of a method of the IL, from its name to its end.
        /// </summary>
        private static string Method(string il, string name)
        {
            // The lazy [^{]*? keeps the match inside one method header, up to the name and its
            // opening parenthesis. The first matching method is taken, and its text ends just
            // before its end-of-method marker.
            int start = Regex.Match(il, @"\.method[^{]*?" + Regex.Escape(name) + @"\(").Index;
            return il.Substring(start, il.IndexOf("} // end of method", start) - start);
        }

        private static void AssertInOrder(string text, params string[] parts)
        {
            // Each part is searched ordinally from where the previous one was found, so the parts
            // must occur in this order; a missing part fails with its own text as the message.
            int at = 0;
            foreach (string part in parts)
            {
                at = text.IndexOf(part, at, StringComparison.Ordinal);
                Assert.True(at >= 0, part);
            }
        }

        [Fact]
        public void FormCreatesItsControlsAndItsActionsReachThem()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domform" + Guid.NewGuid().ToString("N"));
            ProgramBuilder b = new ProgramBuilder("OrderApp", CompileTarget.WPF);
            b.App.AppPath = dir;
            b.Var(b.App, "gnX", Datatype.Decimal, false, 0);
            // frmOrder owns nClicks and six controls. Their creation order is the order Connect
            // stores them in and the XAML lists them in.
            Form form = b.Window(b.App, "frmOrder", Datatype.Form);
            b.Var(form, "nClicks", Datatype.Decimal, false, 0);
            b.Control(form, "lblAmount", Datatype.Label).Properties.Add(PropertyType.Title, "Amount");
            // The Number Datatype property makes dfAmount a SalTextBoxDecimal, which the field
            // declaration assert checks.
            b.Control(form, "dfAmount", Datatype.TextBox).Properties.Add(PropertyType.Datatype, "Number");
            b.Control(form, "dfName", Datatype.TextBoxString);
            b.Control(form, "cbOk", Datatype.CheckBox);
            b.Control(form, "cmbKind", Datatype.ComboBox);
            Control go = b.Control(form, "pbGo", Datatype.Button);
            CodeBlock code = b.Message(go, "SAM_Click");
            b.Line(code, StatementType.Set, "dfAmount = 5");
            b.Line(code, StatementType.Set, "gnX = dfAmount");
            b.Line(code, StatementType.Set, "nClicks = nClicks + 1");
            b.Line(code, StatementType.Set, "cbOk = TRUE");
            b.Line(code, StatementType.Call, "SalSetWindowText(pbGo, cmbKind)");
            b.Line(code, StatementType.Call, "SalSetWindowText(hWndItem, 'Done')");
            // dlgAsk is declared only after this action names it, and becomes a modal dialog box
            // below.
            b.Line(code, StatementType.Call, "SalModalDialog(dlgAsk, hWndForm)");
            b.Line(code, StatementType.Call, "SalSendMsg(dfName, SAM_User, 0, 0)");
            b.Line(code, StatementType.Call, "SalCreateWindow(frmOrder, hWndNULL)");
            b.Line(code, StatementType.Call, "SalMessageBox('Saved', 'Order', MB_Ok | MB_IconAsterisk)");
            b.Line(b.Message(form, "SAM_Create"), StatementType.Call, "SalSetFocus(hWndItem)");
            Form dialog = b.Window(b.App, "dlgAsk", Datatype.Form);
            dialog.FormType = FormBase.FormTypes.DialogBox;
            dialog.Properties.Add(PropertyType.DialogType, "Modal");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            b.Assemble(dir, true);
            string il = File.ReadAllText(Path.Combine(dir, "OrderApp.il"));

            // InitializeComponent loads the XAML the first time; Connect stores each control the
            // XAML connects, in its order, and attaches the button's action.
            string init = Method(il, "InitializeComponent");
            // \1 ties the conditional branch's target to the label that starts the loading code.
            // The branch jumps over an early br.s to SAL$Return, and skipping it leads into the
            // load.
            Assert.Matches(@"brtrue\.s (\w+)\s+nop\s+br\.s SAL\$Return\s+\1:\s+ldarg\.0", init);
            Assert.Contains("Application::LoadComponent(", init);
            string connect = Method(il, "Connect");
            AssertInOrder(connect, "'lblAmount'", "'dfAmount'", "'dfName'", "'cbOk'", "'cmbKind'", "'pbGo'",
                "ldvirtftn instance void 'OrderApp'.'frmOrder'::'pbGo__Clicked'", Windows + "SalButton::add_Clicked(");
            // Every brtrue target found in Connect must also be defined as a label inside Connect.
            foreach (Match next in Regex.Matches(connect, @"brtrue (Lm\d+)"))
                Assert.Contains(next.Groups[1].Value + ":", connect);
            Assert.Contains(".field public class " + Windows + "SalTextBoxDecimal 'dfAmount'", il);

            // The action runs on the form: data fields through their value properties, the window
            // variable as the form's field, the controls and the form itself as the windows passed.
            string click = Method(il, "'pbGo__Clicked'");
            AssertInOrder(click,
                "ldarg.0", "ldfld class " + Windows + "SalTextBoxDecimal 'OrderApp'.'frmOrder'::'dfAmount'", "SalTextBoxDecimal::set_NullableValue(",
                "SalTextBoxDecimal::get_NullableValue()", "stsfld valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal 'OrderApp'.SAL$Globals::'gnX'",
                "ldfld valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal 'OrderApp'.'frmOrder'::'nClicks'", "stfld valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal 'OrderApp'.'frmOrder'::'nClicks'",
                "SalCheckBox::set_Value(bool)",
                "ldfld class " + Windows + "SalButton 'OrderApp'.'frmOrder'::'pbGo'", "SalComboBox::get_Value()", "SalWin::'SetWindowText'(",
                "ldfld class " + Windows + "SalButton 'OrderApp'.'frmOrder'::'pbGo'", "SalWin::'SetWindowText'(",
                "ldarg.0", "call int64 'OrderApp'.'dlgAsk'::ShowDialog(class " + Windows + "ISalWindow)",
                "'dfName'", Windows + "SalWindows::'SendMsg'(class " + Windows + "IMessageable, int64, object, object)",
                "newobj instance void 'OrderApp'.'frmOrder'::.ctor()", "'OrderApp'.'frmOrder'::Show(class " + Windows + "ISalWindow)",
                "ldstr \"Saved\"", "[Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalMessageBox::'Show'(string, string, int64)");
            // Once gnX's load is removed, no ldsfld may remain: nClicks and the controls are read
            // as fields through ldarg.0, not as statics.
            Assert.DoesNotContain("ldsfld", click.Replace("ldsfld valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal 'OrderApp'.SAL$Globals::'gnX'", ""));

            // The form's own action asks the runtime for its current item.
            AssertInOrder(Method(il, "'frmOrder__Create'"), "ldarg.0", Windows + "SalWindows::GetWindowItem(", Windows + "SalWindows::'SetFocus'(");

            // Only the control right after the label names it; the dialog gets its ShowDialog.
            XmlDocument xaml = new XmlDocument();
            xaml.Load(Path.Combine(dir, XamlEngine.XAML_DIR_NAME, "frmOrder.xaml"));
            // Six controls in creation order. Only dfAmount, right after lblAmount, carries the
            // label's name; GetAttribute returns an empty string for the others.
            Assert.Equal(new[] { "", "lblAmount", "", "", "", "" },
                xaml.DocumentElement.FirstChild.ChildNodes.Cast<XmlElement>().Select(e => e.GetAttribute("LabelName")).ToArray());
            // The generated ShowDialog method must call dlgAsk's ShowMe.
            Assert.Contains("int64 'OrderApp'.'dlgAsk'::ShowMe(", Method(il, "ShowDialog"));
        }

        [Fact]
        public void WindowsFormsDialogBoxGetsAFixedDialogBorder()
        {
            ProgramBuilder b = new ProgramBuilder("DlgApp", CompileTarget.WinForm);
            Form dialog = b.Window(b.App, "dlgAsk", Datatype.Form);
            dialog.FormType = FormBase.FormTypes.DialogBox;
            // The emitted text is read straight from the emit engine after Compile, without
            // assembling.
            dialog.Properties.Add(PropertyType.Width, "3");
            dialog.Properties.Add(PropertyType.Height, "2");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            // FormBorderStyle 3 is FixedDialog.
            Assert.Matches(@"ldc\.i4 3\s+callvirt instance void \[System\.Windows\.Forms\]System\.Windows\.Forms\.Form::set_FormBorderStyle\(",
                Method(CompilationContext.EmitEngine.GetText(), "InitializeComponent"));
        }

        [Fact]
        public void WindowClassesAssembleAndTheirActionsReachTheirWindows()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domwincls" + Guid.NewGuid().ToString("N"));
            ProgramBuilder b = new ProgramBuilder("ClassApp", CompileTarget.WPF);
            b.App.AppPath = dir;
            GUIClass formClass = b.WindowClass("clsForm", Datatype.Form);
            b.Var(formClass, "nOpened", Datatype.Decimal, false, 0);
            b.Line(b.Function(formClass, "Title", Datatype.String, new object[0]), StatementType.Return, "SalNumberToStrX(nOpened, 0)");
            CodeBlock code = b.Message(formClass, "SAM_Create");
            b.Line(code, StatementType.Set, "nOpened = nOpened + 1");
            b.Line(code, StatementType.Call, "SalSetWindowText(hWndForm, Title())");
            b.Line(code, StatementType.Call, "SalSetFocus(hWndItem)");
            GUIClass fieldClass = b.WindowClass("clsName", Datatype.TextBoxString);
            b.Line(b.Function(fieldClass, "Label", Datatype.String, new object[0]), StatementType.Return, "'name'");
            b.Line(b.Message(fieldClass, "SAM_Validate"), StatementType.Call, "SalSetWindowText(hWndItem, Label())");
            Form form = b.Window(b.App, "frmMain", Datatype.Form);
            form.BaseClass = "clsForm";
            // frmMain takes clsForm as its base and dfName takes clsName, which the extends and
            // field-type asserts check.
            b.Control(form, "dfName", Datatype.TextBoxString).BaseClass = "clsName";

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            b.Assemble(dir, true);
            string il = File.ReadAllText(Path.Combine(dir, "ClassApp.il"));
            // Carriage returns are removed so the two-line extends text matches whichever line
            // ending the file was written with.
            Assert.Contains("'ClassApp'.'frmMain'\n       extends 'ClassApp'.'clsForm'", il.Replace("\r", ""));
            Assert.Contains(".field public class 'ClassApp'.'clsName' 'dfName'", il);

            // A class's actions run on the object: its variables are fields, its functions are
            // called on it, hWndForm is the form of its root window and hWndItem that form's
            // current item, or in a control's class the root itself.
            string create = Method(il, "'OnCreate'");
            AssertInOrder(create, "ldfld valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal 'ClassApp'.'clsForm'::'nOpened'",
                "stfld valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal 'ClassApp'.'clsForm'::'nOpened'");
            // In OnCreate, hWndForm comes from passing SAL$myRoot to GetWindowForm, and Title is
            // called on the object itself with callvirt before SetWindowText.
            Assert.Matches(@"ldarg\.0\s+ldfld class 'ClassApp'\.'IclsForm' 'ClassApp'\.'clsForm'::SAL\$myRoot\s+call .*SalWindows::GetWindowForm\(.*\s+" +
                @"ldarg\.0\s+ldarg\.0\s+callvirt instance string 'ClassApp'\.'clsForm'::'Title'\(.*\s+call .*SalWin::'SetWindowText'", create);
            Assert.Matches(@"SAL\$myRoot\s+call .*::GetWindowForm\(.*\s+call .*::GetWindowItem\(.*\s+call .*SalWindows::'SetFocus'", create);
            // In the field class, the root is passed to SetWindowText as it is, with no
            // GetWindowForm between them.
            Assert.Matches(@"ldarg\.0\s+ldfld class 'ClassApp'\.'IclsName' 'ClassApp'\.'clsName'::SAL\$myRoot\s+" +
                @"ldarg\.0\s+ldarg\.0\s+callvirt instance string 'ClassApp'\.'clsName'::'Label'\(.*\s+call .*SalWin::'SetWindowText'", Method(il, "'OnValidate'"));
        }

        [Fact]
        public void MenusWithEnabledAndCheckedWhenAssemble()
        {
            string dir = Path.Combine(Path.GetTempPath(), "dommenu" + Guid.NewGuid().ToString("N"));
            ProgramBuilder b = new ProgramBuilder("MenuApp", CompileTarget.WPF);
            b.App.AppPath = dir;
            b.Var(b.App, "gbReady", Datatype.Boolean, false, 0);
            // An application-level named menu with one item. The form below gets its own named
            // mnuTools.
            b.Menu(b.Menu(b.App, "mnuEdit", named: true), "&Copy");
            Form form = b.Window(b.App, "frmMain", Datatype.Form);
            b.Menu(b.Menu(form, "mnuTools", named: true), "&Options");
            Menu file = b.Menu(form, "&File", popup: true);
            // File's enablement, Save's enablement and Save's check state all follow gbReady, the
            // check state through NOT gbReady.
            file.SetEnabledWhen("gbReady", file.hItem);
            Menu save = b.Menu(file, "&Save");
            save.SetEnabledWhen("gbReady", save.hItem);
            save.SetCheckedWhen("NOT gbReady", save.hItem);
            // Instances place both named menus on the form; their classes appear in the IL as
            // frmMain_mnuTools and mnuEdit.
            b.Menu(form, "mnuTools", instance: true);
            b.Menu(form, "mnuEdit", instance: true);
            // The MDI window gets only a popup menu, with no controls.
            b.Menu(b.Menu(b.MDIWindow("mdiMain"), "&Window", popup: true), "&Tile");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            b.Assemble(dir, true);
            string il = File.ReadAllText(Path.Combine(dir, "MenuApp.il"));

            // Opening File sets its item's Enabled and Checked from their expressions; the menu
            // bar's redraw sets File's own and resets the named menus.
            string emulation = "[Elmerio.TD.Runtime.Wpf.Emulation]Elmerio.TD.Runtime.Wpf.Emulation.ImageMenuItem";
            AssertInOrder(Method(il, "Connect"), "ldftn instance void 'MenuApp'.'frmMain'::'frmMain__RedrawMenuBar'()", Windows + "SalForm::add_RedrawMenuBar(",
                "ldvirtftn instance void 'MenuApp'.'frmMain'::'menu_File_Popup'(", emulation + "::add_Popup(");
            // Save appears as menu_File_0, and NOT gbReady as the field load compared to zero with
            // ceq before set_Checked.
            AssertInOrder(Method(il, "'menu_File_Popup'"),
                "'frmMain'::'menu_File_0'", "ldsfld bool 'MenuApp'.SAL$Globals::'gbReady'", emulation + "::set_Enabled(bool)",
                "'frmMain'::'menu_File_0'", "ldsfld bool 'MenuApp'.SAL$Globals::'gbReady'", "ldc.i4.0", "ceq", emulation + "::set_Checked(bool)");
            AssertInOrder(Method(il, "frmMain__RedrawMenuBar"), "'frmMain'::'menu_File'", "'gbReady'", emulation + "::set_Enabled(bool)",
                "MenuApp.frmMain_mnuTools::ResetEnabled()", "MenuApp.mnuEdit::ResetEnabled()");
            // ResetEnabled is an ordinary method, which the runtime loads only without the
            // special-name flags of a constructor.
            Assert.DoesNotMatch(@"rtspecialname\s+instance void\s+ResetEnabled\(", il);
            Assert.Contains(".class public auto ansi beforefieldinit 'MenuApp'.'mnuEdit'\n", il.Replace("\r", ""));
            Assert.Contains(".class public auto ansi beforefieldinit 'MenuApp'.'frmMain_mnuTools'\n", il.Replace("\r", ""));

            // The MDI window has no controls, and its menu bar is still written.
            XmlDocument xaml = new XmlDocument();
            xaml.Load(Path.Combine(dir, XamlEngine.XAML_DIR_NAME, "mdiMain.xaml"));
            XmlElement bar = (XmlElement)xaml.DocumentElement.FirstChild.FirstChild;
            Assert.Equal("MainMenu", bar.LocalName);
            // The menu bar is the first child of the root's first child, and its first entry,
            // named menu_Window, is the popup titled &Window.
            Assert.Equal("menu_Window", ((XmlElement)bar.FirstChild).GetAttribute("x:Name"));
        }

        [Fact]
        public void ProgramWithErrorsIsReportedAndNotEmitted()
        {
            ProgramBuilder b = new ProgramBuilder("BrokenLib", CompileTarget.Library);
            CodeBlock code = b.Function("F", Datatype.Decimal, new object[] { "n", Datatype.Decimal });
            // nMissing is never declared, which gives CompileReferenceUnknown on this line.
            CodeLine undefined = b.Line(code, StatementType.Set, "nMissing = n");
            // Returning a string from a Decimal function is the only other error, and it is
            // reported on the Return line.
            CodeLine wrongType = b.Line(code, StatementType.Return, "'text'");

            b.App.Compile();

            ErrorEngine errors = CompilationContext.ErrorEngine;
            Assert.Equal(undefined.hItem, errors.Single(e => e.Code == ErrorCode.CompileReferenceUnknown).hItem);
            Assert.Equal(wrongType.hItem, errors.Single(e => e.Severity == ErrorSeverity.Error && e.Code != ErrorCode.CompileReferenceUnknown).hItem);
            // With errors reported, nothing is emitted, so the emit text stays empty.
            Assert.Equal("", CompilationContext.EmitEngine.GetText());
        }
    }
}
