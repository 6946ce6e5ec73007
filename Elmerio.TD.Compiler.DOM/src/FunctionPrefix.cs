/*
 * Holds fixed prefixes and names used when composing event function names.
 */
namespace Elmerio.TD.Compiler.DOM {
  public class FunctionPrefix {
    public const string UserEvent = "_UserEvent";
    public const string OnPrefix = "__On";
    public const string On = "On";
  }
}
