/*
 * Contract for evaluating source text with a TDDebugger and reporting a StopReason.
 */
namespace Elmerio.TD.Compiler.Debugger {

	using System.Collections.Generic;

	public interface ITDCompiler {
		bool Evaluate(string source, TDDebugger debugger, List<string> errors, out string result, out StopReason reason);
	}
}
