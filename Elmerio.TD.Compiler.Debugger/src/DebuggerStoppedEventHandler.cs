/*
 * Declares the callback signature for handlers of a debugger stop event.
 */
namespace Elmerio.TD.Compiler.Debugger {

	public delegate void DebuggerStoppedEventHandler(object sender, DebuggerStoppedEventArgs e);
}
