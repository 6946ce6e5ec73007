/*
 * Represents a node of a tree control and writes the IL that declares, creates and fills it. Every
 * node, however deep, becomes a field of the window, which is found by climbing past nodes,
 * controls and tool bars. Each emit step recurses into the child nodes. Calls must run in the
 * order declaration, instantiation, then properties, because EmitProperties loads the fields that
 * the earlier steps declare and store.
 */
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// A node of a tree control. Each node is a field of the window that holds the tree; its child
    /// nodes are added to its own Nodes collection.
    /// </summary>
    public class TreeNode : XamlBase, ISALDOM
    {
        private const string NODE_CLASS = "class [System.Windows.Forms]System.Windows.Forms.TreeNode";
        private string mText;

        public TreeNode(ISALDOM parent)
            : base(parent)
        {
            mType = Datatype.TreeNode;
            mTrueInheritedClass = NODE_CLASS;
        }

        /// <summary>
        /// The node's caption; its name when none was given.
        /// </summary>
        public string Text
        {
            // Falls back to mName only while no text has been set; a text set to the empty string
            // stays empty.
            get { return mText ?? mName; }
            set { mText = value; }
        }

        /// <summary>
        /// The window that holds the tree control, above any tool bar.
        /// </summary>
        private ISALDOM Window
        {
            get
            {
                ISALDOM p = mParent;
                // Climbs through nested nodes, the tree control and any enclosing tool bar. The
                // first ancestor of another kind is taken as the window, or null if there is none.
                while (p is TreeNode || p is Control || p is Toolbar)
                    p = p.Parent;
                return p;
            }
        }

        protected override void SetFullName()
        {
            // Names are built from the window, not from the parent node: a node "n1" in window "W"
            // gets "W::" plus the IL-safe form of "n1" at any depth.
            if (mParent != null && Window != null)
                mFullName = Window.FullName + "::" + Utils.GetILSafeValue(mName);
        }

        protected override bool IsValidChild(ISALDOM newChild)
        {
            return newChild is TreeNode;
        }

        internal void EmitDeclaration()
        {
            CompilationContext.EmitEngine.Add("  .field public " + NODE_CLASS + " " + Utils.GetILSafeValue(mName));
            // Child fields are declared right after their parent's, and all of them sit directly
            // at window level.
            foreach (ISALDOM child in mChildren)
                ((TreeNode)child).EmitDeclaration();
        }

        internal void EmitInstantiation()
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [System.Windows.Forms]System.Windows.Forms.TreeNode::.ctor()", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, NODE_CLASS + " " + mFullName, mhItem);
            foreach (ISALDOM child in mChildren)
                ((TreeNode)child).EmitInstantiation();
        }

        /// <summary>
        /// Sets the name and caption, then adds and sets up the child nodes.
        /// </summary>
        internal void EmitProperties()
        {
            EmitSetString("Name", mName);
            EmitSetString("Text", Text);
            foreach (ISALDOM child in mChildren)
            {
                // Adds the child to this node's Nodes collection. TreeNodeCollection.Add returns
                // the new index, which Pop discards so the stack stays balanced. The child's own
                // properties are set after it has been added.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, NODE_CLASS + " " + mFullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance class [System.Windows.Forms]System.Windows.Forms.TreeNodeCollection [System.Windows.Forms]System.Windows.Forms.TreeNode::get_Nodes()", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, NODE_CLASS + " " + child.FullName, mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance int32 [System.Windows.Forms]System.Windows.Forms.TreeNodeCollection::Add(class [System.Windows.Forms]System.Windows.Forms.TreeNode)", mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Pop, mhItem);
                ((TreeNode)child).EmitProperties();
            }
        }

        private void EmitSetString(string property, string value)
        {
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, NODE_CLASS + " " + mFullName, mhItem);
            // Backslashes are escaped before quotes, so the backslash added for a quote is not
            // doubled: a"b\c becomes "a\"b\\c".
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"" + value.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"", mhItem);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [System.Windows.Forms]System.Windows.Forms.TreeNode::set_" + property + "(string)", mhItem);
        }
    }
}
