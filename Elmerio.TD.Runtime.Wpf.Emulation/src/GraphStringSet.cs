/*
 * String counterpart of GraphDataSet: one SalArray of strings per instance, reachable only through
 * the getter-only Point.
 */
namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  using Elmerio.TD.Runtime.SalSystem;

  public class GraphStringSet : SalFunctionalClass
  {

    private SalArray<string> _point = new SalArray<string>(0);

    public GraphStringSet()
    {
    }

    public SalArray<string> Point
    {
      get { return this._point; }
    }
  }
}
