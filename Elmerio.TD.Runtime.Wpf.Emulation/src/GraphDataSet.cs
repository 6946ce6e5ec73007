/*
 * Wraps one SalDecimal array created per instance; Point has only a getter, so callers edit the
 * array in place.
 */
namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  using Elmerio.TD.Runtime.SalSystem;

  public class GraphDataSet : SalFunctionalClass
  {

    private SalNumericArray<SalDecimal> _point = new SalNumericArray<SalDecimal>(0);

    public GraphDataSet()
    {
    }

    public SalNumericArray<SalDecimal> Point
    {
      get { return this._point; }
    }
  }
}
