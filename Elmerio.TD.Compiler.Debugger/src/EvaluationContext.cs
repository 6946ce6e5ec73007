/*
 * Internal holder pairing a Statement with its HostFunction; it has no logic.
 */
namespace Elmerio.TD.Compiler.Debugger {

	using Elmerio.TD.Compiler.DOM;
	using Elmerio.TD.Compiler.Typhoon;

	internal class EvaluationContext {
		internal Statement EvalStatement { get; set; }
		internal Function HostFunction { get; set; }
	}
}
