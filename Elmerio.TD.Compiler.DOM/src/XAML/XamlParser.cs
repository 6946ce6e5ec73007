/*
 * Parses a XAML string, walks its nodes depth-first, gives unnamed WPF framework elements a
 * generated Name attribute and returns the changed markup. A static counter shared by all calls
 * keeps generated names distinct, and every named element adds a null entry to the caller's list.
 * Parse errors are reported to the error engine instead of thrown, and the walk still runs on the
 * document.
 */
using Elmerio.TD.Compiler.Typhoon;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.IO;
using System.Reflection;

namespace Elmerio.TD.Compiler.DOM.XAML
{
    public class XamlParser
    {
        private static int controlNameCtr = 0;

        public static string LoadControlList(string xaml, IList<ISALDOM> wpfControlList)
        {
            XmlDocument doc = new XmlDocument();
            try
            {
                doc.Load(new StringReader(xaml));
            }
            catch(Exception e)
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.Internal_XAMLErrorParsing, ErrorSeverity.Continuable, 0, e.Message);
            }

            InspectNode(doc, doc, wpfControlList);

            return doc.OuterXml;
        }

        static void InspectNode(XmlDocument document, XmlNode node, IList<ISALDOM> wpfControlList)
        {
            if (node.Attributes != null)
            {
                if (node.Attributes.Count > 0)
                {
                    // Only nodes with at least one attribute are checked, because Attributes is
                    // null for the document node and for non-element nodes. An unprefixed "Name"
                    // is looked for first, then "x:Name".
                    XmlAttribute att = node.Attributes["Name"];
                    if (att == null)
                        att = node.Attributes["x:Name"];

                    if (att == null && IsFrameworkElement(node))
                    {
                        att = document.CreateAttribute("Name");
                        // Generated names run __wpfHostChild_0, __wpfHostChild_1 and so on.
                        att.Value = "__wpfHostChild_" + (controlNameCtr++);
                        node.Attributes.Append(att);
                    }

                    if (att != null)
                        wpfControlList.Add(null);
                }
            }


            // The host element itself is still handled above, and only its children are skipped.
            // The match uses the full node name, so a prefixed host tag is walked.
            if (node.Name != "WindowsFormsHost")
            {
                // WinForm hosts are opaque, so we can ignore them

                foreach (XmlNode childNode in node.ChildNodes)
                {
                    InspectNode(document, childNode, wpfControlList);
                }
            }
        }

        /// <summary>
        /// Prefixed nodes and lookup failures count as framework elements. An unprefixed name
        /// counts only if System.Windows.Controls has a FrameworkElement type of that name:
        /// "Button" does, "Rectangle" does not.
        /// </summary>
        private static bool IsFrameworkElement(XmlNode node)
        {
            if (string.IsNullOrEmpty(node.Prefix))
            {
                // It's in the default namespace...check that it is a WPF framework element
                Type controlType = null;
                try
                {
                    Assembly asm = typeof(System.Windows.FrameworkElement).Assembly;
                    controlType = asm.GetType("System.Windows.Controls." + node.Name);
                }
                catch (Exception)
                {
                    return true;
                }
                return (controlType != null && typeof(System.Windows.FrameworkElement).IsAssignableFrom(controlType));
            }
            else
                return true;
        }
    }
}
